' Drives the main form of a batch tool that prints, converts or zips a list of documents.
' Form1_Load fills the printer list, builds the file grids, creates m_cBatch and sets btnr's
' visibility, and btnStartBatch_Click later reads both. On Start, the file list comes from
' whichever TabFileSelection tab is selected, either from a grid, an open Excel sheet through
' ReadCellsFromExcelFile, or the active document. It goes into m_cBatch.dtFiles along with the
' options of the selected TabPrintConvertZip tab, and then the matching StartBatch method runs.
' Every path out of a long action that reaches ResetsInterface returns the status bar to "Ready"
' and the exit button to "Exit".
Imports Base
Imports System.Drawing.Printing


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            Me.Text = My.Application.Info.AssemblyName & " ~ Ver." & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & " ~ BriteVio"
            Me.Visible = True

            ' Tab 0 holds the file selection, and tab 1 is the results tab that
            ' btnStartBatch_Click switches to.
            tabFilesSelection_BatchResults.SelectTab(0)

            Me.radAutoSelectOrientation.Visible = False
            Me.chkScaleToFit.Visible = False
            Me.GroupBox7.Visible = False
            Me.chkConfirmEachPlot.Visible = False

            ' A default of one copy, which btnStartBatch_Click puts back if the box is left blank.
            txtNumberCopies.Text = "1"

            ' The splash is shown modeless on the UI thread, so the rest of the load continues while
            ' it shows; a second UI thread crashes Mono's X11 WinForms now and then.
            Call ShowSplash()

            ToolTip1.SetToolTip(Me.Image1, "Click here to visit our web site and explore more software!")

            ToolTip1.SetToolTip(Me.TabPage1, "Drag and drop files here. Double click to remove one item at a time from the list.")
            ToolTip1.SetToolTip(Me.UserDGV_DragDrop.DataGridView1, "Drag and drop files here. Double click to remove one item at a time from the list.")
            ToolTip1.SetToolTip(Me.btnSelectExcelFile, "Lists all opened Excel files. Select the appropriate Excel file from the list.")
            ToolTip1.SetToolTip(Me.GroupBox11, "Controls whether to print duplicate file names or not")
            ToolTip1.SetToolTip(Me.optDuplicatesYes, "Controls whether to print duplicate file names or not")
            ToolTip1.SetToolTip(Me.optDuplicatesNo, "Controls whether to print duplicate file names or not")
            ToolTip1.SetToolTip(Me.btnSelectFolderListTab, "If the paths of the documents are not included in the list, browse to the folder where documents are located.")
            ToolTip1.SetToolTip(Me.btnExportToExcelDragDrop, "Export list to Excel for future use.")

            ToolTip1.SetToolTip(Me.btnSelectFolder_SearchFoldersTab, "Search for documents in the selected folder(s). You can click Select Folder button again and add other files to the list.")
            ToolTip1.SetToolTip(Me.UserDGV1_SearchFolders, "Double click to remove one item at a time from the list.")
            ToolTip1.SetToolTip(Me.btnExportToExcelSearchFolders, "Export list to Excel for future use.")

            ToolTip1.SetToolTip(Me.btnHelp, "Click here to visit our web site for help on this software and to explore more software!")
            ToolTip1.SetToolTip(Me.txtScale, "Print scale factor from 1% to 1000%")

            optProcessActiveDoc.Checked = True 'Use as default

            Dim sPrinterName As String
            For Each sPrinterName In PrinterSettings.InstalledPrinters
                lstPlotDevices.Items.Add(sPrinterName)
            Next
            ' Assigning Text to itself makes the list match the text again against the printer
            ' names just added, so an equal name becomes the selection.
            lstPlotDevices.Text = lstPlotDevices.Text

            ToolStripStatusLabel1.Text = "Please wait. Initializing!"
            ToolStripStatusLabel1.ForeColor = Color.White
            ToolStripStatusLabel1.BackColor = Color.Red
            ' Lets the red status label repaint before the slower grid setup below runs.
            Application.DoEvents()

            ' One style object is shared by both file grids, so a change to it shows in both.
            Dim dgvCellStyle1 As New DataGridViewCellStyle
            dgvCellStyle1.SelectionBackColor = Color.SkyBlue
            ' Mono's link cells paint with the default cell style's Font and throw when it is unset.
            dgvCellStyle1.Font = UserDGV_DragDrop.DataGridView1.Font

            'Files drop down
            Dim dgvColumnDragDrop As New DataGridViewLinkColumn
            ' This name matches the column of the DataTables built in btnStartBatch_Click and
            ' ReadCellsFromExcelFile, and with AutoGenerateColumns off, bound tables fill only
            ' this column.
            dgvColumnDragDrop.DataPropertyName = "Path and File Name"
            dgvColumnDragDrop.Name = "Path and File Name"
            dgvColumnDragDrop.HeaderText = "Path and File Name"
            dgvColumnDragDrop.SortMode = DataGridViewColumnSortMode.Automatic
            dgvColumnDragDrop.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

            UserDGV_DragDrop.DataGridView1.Columns.Add(dgvColumnDragDrop)
            UserDGV_DragDrop.DataGridView1.AutoGenerateColumns = False
            dgvColumnDragDrop.Width = 780

            UserDGV_DragDrop.DataGridView1.DefaultCellStyle = dgvCellStyle1
            UserDGV_DragDrop.DataGridView1.AllowDrop = True
            UserDGV_DragDrop.DataGridView1.AllowUserToAddRows = False
            UserDGV_DragDrop.DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect

            'for search folders selection
            Dim dgvColumnSearchFolders As New DataGridViewLinkColumn
            dgvColumnSearchFolders.DataPropertyName = "Path and File Name"
            dgvColumnSearchFolders.Name = "Path and File Name"
            dgvColumnSearchFolders.HeaderText = "Path and File Name"
            dgvColumnSearchFolders.SortMode = DataGridViewColumnSortMode.Automatic
            dgvColumnSearchFolders.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

            UserDGV1_SearchFolders.DataGridView1.Columns.Add(dgvColumnSearchFolders)
            UserDGV1_SearchFolders.DataGridView1.AutoGenerateColumns = False
            dgvColumnSearchFolders.Width = 780

            UserDGV1_SearchFolders.DataGridView1.DefaultCellStyle = dgvCellStyle1
            UserDGV1_SearchFolders.DataGridView1.AllowUserToAddRows = False
            UserDGV1_SearchFolders.DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect

            UserDGV1_SearchFolders.GroupBox1.Text = "Documents found in the specified folder(s):"
            ' Calling the handler with Nothing arguments applies the initial state of the zip
            ' checkbox to its dependent controls.
            chkZipFilesIndividually_CheckedChanged(Nothing, Nothing)

            ' m_cBatch must exist before any Start click, because every batch path reads or writes
            ' its members.
            m_cBatch = New clsBatch(Me)

            Call ResetsInterface()

            ' btnr.Visible, set here from t.ein(), is the flag btnStartBatch_Click checks before
            ' running a batch.
            if not t.ein() then
                btnr.Visible = true
                dim reg as long = t.preatirziu
                dim frmf as new tfr
                frmf.ShowDialog
            else
                btnr.Visible = false
            end if

        Catch ex As Exception
            ' Any exception ends the load at the failing step, and the steps after it are skipped.
            clsError.FormatErrorText(ex, "")
        End Try

    End Sub

    Private Sub lstPlotDevices_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstPlotDevices.SelectedIndexChanged

        ToolStripStatusLabel1.Text = "Getting Media Sizes..."
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        Application.DoEvents()

        With lstMediaSizes
            .BeginUpdate()
            ' The media list is rebuilt for each printer choice, so sizes from the previous
            ' printer never remain.
            .Items.Clear()
            ' PrinterSettings.IsValid is False for a name that is not an installed printer, and
            ' then the media list stays empty. Under Mono, setting PrinterName to a name CUPS does
            ' not know throws, so only an installed printer's name is set.
            Dim bInstalled As Boolean = PrinterSettings.InstalledPrinters.Cast(Of String).Contains(lstPlotDevices.Text)
            If bInstalled Then m_oPrinterSettings.PrinterName = lstPlotDevices.Text
            If bInstalled AndAlso m_oPrinterSettings.IsValid Then
                Dim oPaperSize As PaperSize
                For Each oPaperSize In m_oPrinterSettings.PaperSizes
                    ' After the loop, m_oPaperSize holds the last paper size the printer reports.
                    m_oPaperSize = oPaperSize
                    .Items.Add(oPaperSize.PaperName)
                Next
            End If
            .EndUpdate()
        End With
        lstMediaSizes.Text = lstMediaSizes.Text

        ' When the old text is not among the new printer's sizes, it is cleared so the Start check
        ' on SelectedIndex asks for a media size.
        If lstMediaSizes.SelectedIndex < 0 Then
            lstMediaSizes.Text = ""
        End If

        Call ResetsInterface()

    End Sub

    Private Sub lstMediaSizes_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstMediaSizes.SelectedIndexChanged

        Dim oPaperSize As PaperSize

        ' Mono's PaperSizes throws for a printer that is not valid.
        If Len(lstMediaSizes.Text) > 0 AndAlso m_oPrinterSettings.IsValid Then
            For Each oPaperSize In m_oPrinterSettings.PaperSizes
                m_oPaperSize = oPaperSize
                If lstMediaSizes.Text = m_oPaperSize.PaperName Then
                End If
            Next
        End If

    End Sub

    Private Sub radUseInitialFileLocationConvertion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radUseInitialFileLocationConvertion.CheckedChanged

        ' With the initial file location chosen, output goes beside the source files, so the
        ' folder box is not used.
        If radUseInitialFileLocationConvertion.Checked = True Then
            Me.txtConvertedFileLocation.Enabled = False
        Else
            Me.txtConvertedFileLocation.Enabled = True
        End If

    End Sub


    Private Sub btnSelectConvertedFileLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectConvertedFileLocation.Click

        Dim sFolder As String = Me.txtConvertedFileLocation.Text

        ' Called directly by btnStartBatch_Click with Nothing arguments when the output folder is
        ' missing, so it must not depend on sender or e.
        Me.FolderBrowserDialog1.ShowNewFolderButton = True 'Set the new folder button to visible
        If Len(sFolder) <> 0 Then 'check to see if there is something typed into the box
            Me.FolderBrowserDialog1.SelectedPath = sFolder
        End If

        Me.FolderBrowserDialog1.Description = "Select a Folder"

        Dim DR As DialogResult

        DR = Me.FolderBrowserDialog1.ShowDialog()

        If DR = Windows.Forms.DialogResult.OK Then

            sFolder = Me.FolderBrowserDialog1.SelectedPath

            ' Adds a trailing backslash only when one is missing: "C:\Out" becomes "C:\Out\",
            ' while "C:\" stays as it is.
            If Mid(sFolder, Len(sFolder), 1) <> "\" Then
                sFolder = Me.FolderBrowserDialog1.SelectedPath & "\"
            End If

            Me.txtConvertedFileLocation.Text = sFolder

        End If

    End Sub

    Private Sub btnStartBatch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnStartBatch.Click

        ' btnr.Visible carries the result of t.ein() from Form1_Load; when it is visible,
        ' t.InregClickuri runs, and a t.lZileramase below 1 shows tfr and stops the batch.
        If btnr.Visible = true then
            t.InregClickuri
            if t.lZileramase < 1 then
                dim frmf as new tfr
                frmf.ShowDialog
                exit sub
            end if
        end if

        'check that MicroStation is running
        ' The MicroStation check is skipped only for Zip with a file list. Print and Convert
        ' always need a running "ustation" process, and so does Zip when the source is Active
        ' Document. IsProcessRunning is treated as a count, so anything below 1 means not running.
        If Not (Me.TabPrintConvertZip.SelectedTab.Text = "Zip" And Not (Me.TabFileSelection.SelectedTab.Text = "Active Document")) Then
            If m_cBatch.IsProcessRunning("ustation") < 1 Then
                MsgBox("Please start MicroStation then try again!")
                Exit Sub
            End If
        End If

        ' Previous results are unbound, and the found and not-found counters reset, before a new
        ' run.
        Me.UserDGV1_BatchResults.DataGridView1.DataSource = Nothing
        m_lFilesFound = 0 'Global files count
        m_lFilesNotFound = 0 'Global files count

        'files selection errors logic

        If Me.TabFileSelection.SelectedTab.Text = "Drag and Drop" Then

            If Me.UserDGV_DragDrop.DataGridView1.RowCount = 0 Then
                MsgBox("The application is in drag and drop mode, but there are no files in the drag and drop file list.")
                Exit Sub
            End If

            ' The file source is chosen by the tab caption text, so renaming a tab breaks this
            ' chain, and when no caption matches, dtFiles keeps its earlier value.
            m_cBatch.dtFiles = clsDataSetUtility.DgvToDt(UserDGV_DragDrop.DataGridView1)

        ElseIf Me.TabFileSelection.SelectedTab.Text = "Load File List" Then


            If txtReadDataFromFile.Text = "" Then
                MsgBox("Please select Excel file to read document list from!")
                Exit Sub
            End If

            If Not IsNumeric(txtReadSheetNumber.Text) Then
                MsgBox("Please enter a numeric value for the 'Sheet Number' box!")
                txtReadSheetNumber.Focus()
                Exit Sub
            Else
                ' The text is compared as a number: "0.5" passes IsNumeric but fails here, while
                ' "1.5" passes and CShort later rounds it to 2.
                If txtReadSheetNumber.Text < 1 Then
                    MsgBox("Please enter a value greater than 0 for the sheet number!")
                    txtReadSheetNumber.Focus()
                    Exit Sub
                End If
            End If


            If txtReadLookUpColumn.Text = "" Then
                MsgBox("Please fill the 'From Column' box!")
                txtReadLookUpColumn.Focus()
                Exit Sub
            End If


            If Not IsNumeric(Me.txtReadStartAtRow.Text) Then
                MsgBox("Please enter a numeric value in the 'Start at Row' box!")
                txtReadStartAtRow.Focus()
                Exit Sub
            Else 'numeric value check
                If Me.txtReadStartAtRow.Text < 1 Then
                    MsgBox("Please enter a value greater than 0 in the 'Start at Row' box!")
                    txtReadStartAtRow.Focus()
                    Exit Sub
                End If
            End If

            ' The two options can both be unchecked, so one of them must be chosen explicitly.
            If Not Me.optFileLocationInExcelLoadList.Checked And Not Me.optUseFolderLoadList.Checked Then
                MsgBox("Please select one of the two options for the file locations!")
                Exit Sub
            End If

            If Len(txtUseFolderListTab.Text) = 0 And Me.optUseFolderLoadList.Checked = True Then
                MsgBox("Please select the folder where documents are located!")
                Exit Sub
            End If

            ' ReadCellsFromExcelFile returns Nothing after already showing its own message, so
            ' this branch only exits.
            Dim tab As DataTable = ReadCellsFromExcelFile()

            If tab Is Nothing Then
                Exit Sub
            End If

            m_cBatch.dtFiles = tab

        ElseIf Me.TabFileSelection.SelectedTab.Text = "Search Folder" Then

            If Me.UserDGV1_SearchFolders.DataGridView1.RowCount = 0 Then
                MsgBox("The application is in Search Folder mode, but there are no files in the list.")
                Exit Sub
            End If

            m_cBatch.dtFiles = clsDataSetUtility.DgvToDt(Me.UserDGV1_SearchFolders.DataGridView1)

        ElseIf Me.TabFileSelection.SelectedTab.Text = "Active Document" Then

            Dim dtab As New DataTable

            dtab.Columns.Add("Path and File Name", GetType(String))
            ' The single row holds the full name of the active document; a blank name means there
            ' is none, and the run ends without a message.
            dtab.Rows.Add(m_cBatch.GetActiveDGN_FullName)

            If dtab.Rows(0).Item(0).ToString.Trim = "" Then
                Exit Sub
            End If

            m_cBatch.dtFiles = dtab

        End If

        If Me.TabPrintConvertZip.SelectedTab.Text = "Print" Then

            If lstPlotDevices.SelectedIndex = -1 Then
                lstPlotDevices.Focus()
                MsgBox("Please select printer or plotter!")
                Exit Sub
            End If

            If lstMediaSizes.SelectedIndex = -1 Then
                lstMediaSizes.Focus()
                MsgBox("Please select media size!")
                Exit Sub
            End If

            If Me.chkScaleToFit.Checked = False Then
                ' The scale must read as a whole percentage from 1 to 1000: "1500" is rejected,
                ' and "12.5" is accepted as 12 through CInt's rounding to even.
                If Not IsNumeric(Me.txtScale.Text) Then
                    Me.txtScale.Focus()
                    MsgBox("Please enter print scale factor from 1 to 1000")
                    Exit Sub
                Else
                    If Len(Me.txtScale.Text) = 0 Then
                        Me.txtScale.Focus()
                        MsgBox("Please enter print scale factor from 1 to 1000")
                        Exit Sub
                    ElseIf CInt(Me.txtScale.Text) < 1 Or CInt(Me.txtScale.Text) > 1000 Then
                        Me.txtScale.Focus()
                        MsgBox("Please enter print scale factor from 1 to 1000")
                        Exit Sub
                    End If
                End If
            Else
                ' With scale to fit on, a blank scale box falls back to 100 percent.
                If Len(Me.txtScale.Text) = 0 Then
                    Me.txtScale.Text = "100"
                End If
            End If

            Dim bPlotModels As Boolean = Me.Option23.Checked

            If Len(Me.txtNumberCopies.Text) < 1 Then
                Me.txtNumberCopies.Text = "1"
            End If

        ElseIf Me.TabPrintConvertZip.SelectedTab.Text = "Convert" Then

            ' A missing or nonexistent output folder shows a message, opens the folder browser and
            ' still exits, so the user must press Start again after choosing.
            If Me.radUseFolderConvertion.Checked = True Then
                If Len(Me.txtConvertedFileLocation.Text) < 1 Then
                    Me.txtConvertedFileLocation.Focus()
                    MsgBox("Please select converted file location.")

                    'execute the btnSelectLocation button click event;
                    Call Me.btnSelectConvertedFileLocation_Click(Nothing, Nothing)

                    Exit Sub
                ElseIf System.IO.Directory.Exists(Me.txtConvertedFileLocation.Text) = False Then

                    Me.txtConvertedFileLocation.Focus()
                    MsgBox("Folder does not exist! Please re-select converted file location.")

                    ' execute the btnSelectLocation button click event;
                    Call Me.btnSelectConvertedFileLocation_Click(Nothing, Nothing)

                    Exit Sub

                End If
            Else
                ' Nothing to check because the converion will ocurr in the same directory
            End If

            ' At least one of the four output formats must be checked, or the convert run would
            ' produce nothing.
            If Me.chkSaveToDWG.Checked = False And Me.chkSaveToDXF.Checked = False And Me.chkSaveToV7.Checked = False And Me.chkSaveToV8.Checked = False Then
                MsgBox("You are in Convert mode but there is no file format selected to convert to.")
                Exit Sub
            End If
            m_cBatch.bSaveToDWG = Me.chkSaveToDWG.Checked
            m_cBatch.bSaveToDXF = Me.chkSaveToDXF.Checked
            m_cBatch.bSaveToV7 = Me.chkSaveToV7.Checked
            m_cBatch.bSaveToV8 = Me.chkSaveToV8.Checked
            m_cBatch.bUseInitialFileLocationConvertion = Me.radUseInitialFileLocationConvertion.Checked
            m_cBatch.sConvertedFileLocation = clsUtil.Path_FixTrailingSeparator(Me.txtConvertedFileLocation.Text, "")

        ElseIf Me.TabPrintConvertZip.SelectedTab.Text = "Zip" Then

            'Zip frame controls validation
            If Me.chkZipFilesIndividually.Checked = False Then
                ' A zip file name is needed only for one combined archive; with zipping
                ' individually it is not checked, though it is still passed to m_cBatch.
                If Len(Me.txtZipFileName.Text) = 0 Then
                    Me.txtZipFileName.Focus()
                    MsgBox("Please enter the Zip file name.")
                    Exit Sub
                End If
            End If

            If Me.radUseFolderZip.Checked = True Then
                If Len(Me.txtZipFileLocation.Text) < 1 Then
                    Me.txtZipFileLocation.Focus()
                    MsgBox("Please select Zip file location.")

                    'execute the btnSelectLocation button click event;
                    Call Me.btnSelectZipFileLocation_Click(Nothing, Nothing)

                    Exit Sub
                ElseIf System.IO.Directory.Exists(Me.txtZipFileLocation.Text) = False Then

                    Me.txtZipFileLocation.Focus()
                    MsgBox("Folder does not exist! Please re-select Zip file location.")

                    'execute the btnSelectLocation button click event;
                    Call Me.btnSelectZipFileLocation_Click(Nothing, Nothing)

                    Exit Sub

                End If
            End If
            m_cBatch.sZipFileName = Me.txtZipFileName.Text
            m_cBatch.bZipFilesIndividually = Me.chkZipFilesIndividually.Checked

            m_cBatch.bUseInitialFileLocationZip = Me.radUseInitialFileLocationZip.Checked
            m_cBatch.sZipFileLocation = Me.txtZipFileLocation.Text

        End If

        ' Old spliced files are deleted before the new unique one is created, so that the delete
        ' pattern cannot remove the file just made.
        If Me.TabPrintConvertZip.SelectedTab.Text = "Print" Then
            'delete previous spliced files 
            clsPrint.DeleteSplicedFiles(m_sSpoolPath, m_sSplicedFilePattern & "*.plt")

            'create unique spliced file
            m_sSplicedFileName = clsPrint.CreateUniqueFile(m_sSpoolPath, m_sSplicedFilePattern & "*")
        End If

        ToolStripStatusLabel1.Text = "Please wait!"
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        Application.DoEvents()

        ' Everything is disabled except the exit button, which is relabelled "Cancel" for the run;
        ' ResetsInterface later sets the caption back to "Exit".
        Call DisableInterface()
        btnExit.Enabled = True
        btnExit.Text = "Cancel"

        Me.tabFilesSelection_BatchResults.SelectTab(1)

        ' Printer and paper names are passed for every mode, not only Print.
        m_cBatch.sPrinterName = lstPlotDevices.Text
        m_cBatch.sPaperName = lstMediaSizes.Text

        m_cBatch.m_cntrPrintModelOptions = Me.grpPrintModelOptions.Controls


        If Me.TabPrintConvertZip.SelectedTab.Text = "Print" Then
            m_cBatch.StartBatchPrint(Me.UserDGV1_BatchResults.DataGridView1, Me.TabFileSelection)

        ElseIf Me.TabPrintConvertZip.SelectedTab.Text = "Convert" Then
            m_cBatch.StartBatchConvert(Me.UserDGV1_BatchResults.DataGridView1, Me.TabFileSelection)

        ElseIf Me.TabPrintConvertZip.SelectedTab.Text = "Zip" Then

            m_cBatch.StartBatchZip(Me.UserDGV1_BatchResults.DataGridView1, Me.TabFileSelection)

        End If

        ' After the batch method returns, the form is restored, and the handlers called with
        ' Nothing arguments refresh the controls that depend on the current tab and on the scale
        ' checkbox.
        Call ResetsInterface()
        Call EnableInterface()
        Call PrintConvert_Changed(Nothing, Nothing) 'reload tab print tab data
        Call chkScaleToFit_CheckedChanged(Nothing, Nothing)
        Me.Activate()

    End Sub

    Private Sub ResetsInterface()

        Me.ToolStripStatusLabel1.BackColor = Color.LightGreen
        ' The default control fore color is turned back into a named color, which undoes the white
        ' set during busy states.
        Me.ToolStripStatusLabel1.ForeColor = Color.FromName(Control.DefaultForeColor.Name)
        Me.Cursor = Cursors.Default
        ToolStripStatusLabel1.Text = "Ready"
        ' Forces the "Ready" state to paint at once, even when a long action follows on the same
        ' thread.
        Application.DoEvents()

        Me.btnExit.Text = "Exit"

    End Sub

    Private Sub btnExportToExcelDragDrop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportToExcelDragDrop.Click

        ToolStripStatusLabel1.Text = "Please wait!"
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        Application.DoEvents()

        ' The export runs only when the grid has rows, but the interface is reset on both paths.
        If Me.UserDGV_DragDrop.DataGridView1.RowCount > 0 Then 'validate that data nneds to be exported

            Call DisableInterface()
            btnExit.Enabled = True
            btnExit.Text = "Cancel"

            m_cDGV_to_XLS.WriteDataGridViewToXLS_COM(Me.UserDGV_DragDrop.DataGridView1, Nothing)

            Call EnableInterface()

        Else
            MsgBox("There is nothing to export!")
        End If

        Call ResetsInterface()

    End Sub

    Private Sub btnSelectExcelFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectExcelFile.Click

        ' Any result other than SUCCEEDED is treated as Excel not running.
        If m_cExcel.ConnectToExcel(True, True, True, True) <> clsExcel._eRetVal.SUCCEEDED Then
            MsgBox("Excel is not running! Open an Excel file and try again.")
            Exit Sub
        End If

        ' The workbook list is stored in a form field before FormFoundExelFiles opens, and the
        ' chosen file name comes back through the dialog's Tag, or Nothing if none was chosen.
        m_oAllWorkbooks = m_cExcel.GetAllWorkbooks()
        Dim frmFoundExcelFiles As New FormFoundExelFiles()
        frmFoundExcelFiles.ShowDialog()
        If frmFoundExcelFiles.Tag IsNot Nothing Then
            Me.txtReadDataFromFile.Text = frmFoundExcelFiles.Tag.ToString()
        End If
        ' Forms shown with ShowDialog are not disposed when they close, so the dialog is disposed
        ' here explicitly.
        Call frmFoundExcelFiles.Dispose()
        Me.Activate()

    End Sub

    Private Sub optUseFolderLoadList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optUseFolderLoadList.CheckedChanged

        ' The folder box is enabled only when names from Excel are to be joined to a folder, which
        ' is the same option ReadCellsFromExcelFile checks.
        If Me.optUseFolderLoadList.Checked Then
            Me.txtUseFolderListTab.Enabled = True
        Else
            Me.txtUseFolderListTab.Enabled = False
        End If

    End Sub

    Private Sub btnSelectFolderListTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFolderListTab.Click

        ' No new-folder button is offered, because this folder must already hold the listed
        ' documents.
        Me.FolderBrowserDialog1.ShowNewFolderButton = False
        If Len(Me.txtUseFolderListTab.Text) <> 0 Then 'check to see if there is something typed into the box
            Me.FolderBrowserDialog1.SelectedPath = Me.txtUseFolderListTab.Text
        End If

        Me.FolderBrowserDialog1.Description = "Select a Folder"

        Dim DR As DialogResult
        DR = Me.FolderBrowserDialog1.ShowDialog()

        If DR = Windows.Forms.DialogResult.OK Then
            Me.txtUseFolderListTab.Text = clsUtil.Path_FixTrailingSeparator(Me.FolderBrowserDialog1.SelectedPath, "")
        End If

    End Sub

    Private Function ReadCellsFromExcelFile() As DataTable

        Dim bFound As Boolean
        Dim sFileName As String = Me.txtReadDataFromFile.Text

        ' Only the text after the last backslash is kept, so "C:\Lists\files.xlsx" is looked up as
        ' "files.xlsx" among the open workbooks.
        sFileName = Mid(sFileName, InStrRev(sFileName, "\") + 1)

        If m_cExcel.ConnectToExcel(True, True, True, True) <> clsExcel._eRetVal.SUCCEEDED Then
            MsgBox("Excel is not running! Open an Excel file and try again.")
            ' Each early exit returns Nothing after showing a message, which btnStartBatch_Click
            ' treats as a cancelled start.
            Exit Function
        End If

        'check that the workbook is opened;
        bFound = m_cExcel.GetWorkbookAndActiveSheet(sFileName)
        If bFound = False Then
            MsgBox("The specified Excel file is not open: " & sFileName)
            Exit Function
        End If

        'select the appropriate sheet
        bFound = m_cExcel.GetSheet(CShort(Me.txtReadSheetNumber.Text), "")
        If bFound = False Then
            MsgBox("The specified sheet does not exits: " & Me.txtReadSheetNumber.Text)
            Exit Function
        End If

        Dim dt As DataTable = Nothing
        ' ReadColumn fills dt from the chosen column, starting at the chosen row, and the next
        ' line relies on dt being set afterwards.
        m_cExcel.ReadColumn(Me.txtReadLookUpColumn.Text, dt, CShort(Me.txtReadStartAtRow.Text), 0)

        ' Renaming the column to "Path and File Name" lets the table bind to the grid columns and
        ' match tables from the other sources.
        dt.Columns(0).ColumnName = "Path and File Name"

        ' Names read from Excel are joined to the folder chosen under "Use folder:".
        If optUseFolderLoadList.Checked Then
            For Each dr As DataRow In dt.Rows
                ' Each cell's text is appended to the folder as Path_FixTrailingSeparator returns
                ' it, so the cells should hold bare file names.
                dr(0) = clsUtil.Path_FixTrailingSeparator(txtUseFolderListTab.Text, "") & dr(0)
            Next
        End If

        If optDuplicatesYes.Checked = False Then 'remove duplicates
            ' ToTable with distinct set keeps one row per path, so rows a, b, a become a, b. It
            ' runs after the folder join, so whole paths are compared.
            dt = dt.DefaultView.ToTable(True, dt.Columns(0).ColumnName)
        End If

        Return dt

    End Function


End Class
