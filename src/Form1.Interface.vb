' Handles the main window's user actions: building a list of .dgn files by folder search or by
' picking files, exporting grids to Excel, sending a spooled plot file to a printer, setting zip
' options, and collapsing or expanding side panels. A folder search disables the form, turns
' btnExit into a Cancel button and calls RecursiveSearch, which pumps messages and stops once
' btnExit.Text reads Exit again; btnExit_Click sets that text. Found paths collect in
' m_sAllFileNames, whose slot 0 stays empty, and are then copied into the search grid. The print
' paths call Spooling only while the Print tab is selected, and Spooling throws if the plot file
' is missing. The form paints its own vertical gradient background on every Paint event.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


#Region "Member Variables"

#End Region


#Region "Search Folders"

    Private Sub btnSelectFolderSearchFoldersTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFolder_SearchFoldersTab.Click

        ' Disable the form but keep btnExit live and labelled Cancel, so the user can stop
        ' RecursiveSearch, which checks that label on each folder it enters.
        DisableInterface()
        btnExit.Enabled = True
        btnExit.Text = "Cancel"

        ' Reset to a single empty slot before the dialog opens, so a cancelled dialog also leaves
        ' an empty list; grid rows already present are not cleared, and new results are appended
        ' after them.
        ReDim m_sAllFileNames(0)

        FolderBrowserDialog1.ShowNewFolderButton = False

        If Len(txtSelectFolder_SearchFoldersTab.Text) <> 0 Then
            FolderBrowserDialog1.SelectedPath = txtSelectFolder_SearchFoldersTab.Text
        End If
        FolderBrowserDialog1.Description = "Select a Folder"

        Dim result As DialogResult = FolderBrowserDialog1.ShowDialog()

        ' Any result other than Cancel starts the search.
        If result <> DialogResult.Cancel Then

            ToolStripStatusLabel1.Text = "Please wait!"

            txtSelectFolder_SearchFoldersTab.Text = Base.clsUtil.Path_FixTrailingSeparator(FolderBrowserDialog1.SelectedPath, "")

            ' The search appends to m_sAllFileNames starting at index 1, because slot 0 is the
            ' empty placeholder made above.
            RecursiveSearch(txtSelectFolder_SearchFoldersTab.Text, "*.dgn", m_sAllFileNames)

            ' Only the placeholder is left, so nothing was found; a Nothing slot compares equal to
            ' vbNullString in VB string comparison.
            If m_sAllFileNames.Length = 1 And m_sAllFileNames(0) = vbNullString Then
                MsgBox("No MicroStation documents found in the specified folder.")

            Else
                ' Start at 1 to skip the placeholder, e.g. two files found give length 3 and add
                ' rows for indices 1 and 2.
                For i As Integer = 1 To m_sAllFileNames.Length - 1
                    UserDGV1_SearchFolders.DataGridView1.Rows.Add(m_sAllFileNames(i))
                Next

            End If

        End If

        ResetsInterface()
        EnableInterface()

        UserDGV1_SearchFolders.DataGridView1.ClearSelection()
    End Sub

    Private Sub btnSelectFiles_SearchFoldersTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFiles_SearchFoldersTab.Click

        OpenFileDialog1.Title = "Select one or more files. Use Ctrl or Shift keys for multiple selections."
        OpenFileDialog1.Filter = "*.dgn|*.dgn|*.*|*.*"
        OpenFileDialog1.FileName = ""
        ' The text box holds the folder of the first file from the previous pick (set below), so
        ' the dialog reopens there.
        If Len(txtSelectFiles_SearchFoldersTab.Text) <> 0 Then OpenFileDialog1.InitialDirectory = txtSelectFiles_SearchFoldersTab.Text
        OpenFileDialog1.Multiselect = True
        If OpenFileDialog1.ShowDialog = DialogResult.OK Then
            Dim sFiles() As String = OpenFileDialog1.FileNames
            ' Rows are appended without a duplicate check, so picking the same file twice lists it
            ' twice.
            For i As Integer = 0 To sFiles.Length - 1
                UserDGV1_SearchFolders.DataGridView1.Rows.Add(sFiles(i))
            Next

            ' The array is never empty here, because an OK result from the dialog means at least
            ' one file was chosen.
            txtSelectFiles_SearchFoldersTab.Text = Base.clsUtil.Path_FixTrailingSeparator(New System.IO.FileInfo(sFiles(0)).DirectoryName, "")
        End If


        UserDGV1_SearchFolders.DataGridView1.ClearSelection()

    End Sub

    Private Sub btnExportToExcelSearchFolders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportToExcelSearchFolders.Click

        ToolStripStatusLabel1.Text = "Please wait!"
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        ' Let the status label repaint before the export blocks the UI thread.
        Application.DoEvents()

        If UserDGV1_SearchFolders.DataGridView1.RowCount > 0 Then
            DisableInterface()
            btnExit.Enabled = True
            btnExit.Text = "Cancel"
            ' Exports the search grid; the Cancel label only changes btnExit's text, and this call
            ' does not check it.
            m_cDGV_to_XLS.WriteDataGridViewToXLS_COM(UserDGV1_SearchFolders.DataGridView1, Nothing)
            EnableInterface()

        Else
            MsgBox("There is nothing to export!")
        End If

        ' Runs on both branches, so the interface is reset even when there was nothing to export.
        ResetsInterface()
    End Sub

    ''' <summary>
    ''' Same export sequence as the search-folders button, but it writes the batch results grid.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ToolStripStatusLabel1.Text = "Please wait!"
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        Application.DoEvents()

        If UserDGV1_BatchResults.DataGridView1.RowCount > 0 Then
            DisableInterface()
            btnExit.Enabled = True
            btnExit.Text = "Cancel"
            m_cDGV_to_XLS.WriteDataGridViewToXLS_COM(UserDGV1_BatchResults.DataGridView1, Nothing)
            EnableInterface()

        Else
            MsgBox("There is nothing to export!")
        End If

        ResetsInterface()
    End Sub

    Private Sub PrintOrConvertSearchFolders()

        ' The tab is matched by its caption, so renaming the Print tab turns spooling off; an
        ' exception from Spooling skips the message below.
        If TabPrintConvertZip.SelectedTab.Text = "Print" AndAlso m_lFilesFound > 0 Then
            Spooling()
        End If

        ToolStripStatusLabel1.Text = "Finished"

        MsgBox("Finished processing: " & m_lFilesFound & " documents" & vbLf _
        & "Skipped: " & m_lFilesNotFound)

    End Sub

    ''' <summary>
    ''' Depth-first walk that appends every match of strPattern to sAllFileNames, entering
    ''' subfolders only while chkUseSubFolders is checked.
    ''' </summary>
    Private Sub RecursiveSearch(ByVal sPath As String, ByVal strPattern As String, ByRef sAllFileNames() As String)

        ' Enter a folder. Retrieve the Subfolders and the Files.


        Dim stringDirectory As String
        Dim subDirectoryEntries() As String
        Dim stringFile As String
        Dim FileInfo As System.IO.FileInfo

        ' Pumping messages here lets a click on btnExit (Cancel) run mid-search and set its text
        ' to Exit.
        Application.DoEvents()

        If btnExit.Text = "Exit" Then
            Exit Sub
        End If

        ' Any exception, for example a folder that cannot be read, is swallowed, so that folder's
        ' remaining files and all its subfolders are skipped silently.
        Try
            subDirectoryEntries = System.IO.Directory.GetDirectories(sPath)
            Dim FileList() As String
            FileList = System.IO.Directory.GetFiles(sPath, strPattern)

            For Each stringFile In FileList

                FileInfo = New Base.clsFileInfoEx(stringFile).FileInfo

                ' Grow by one: the new upper bound equals the old length, e.g. length 1 becomes 2
                ' and the path goes into index 1.
                ReDim Preserve sAllFileNames(sAllFileNames.Length)
                sAllFileNames(sAllFileNames.Length - 1) = FileInfo.DirectoryName & "\" & FileInfo.Name

            Next

            If chkUseSubFolders.CheckState = CheckState.Checked Then
                For Each stringDirectory In subDirectoryEntries
                    RecursiveSearch(stringDirectory, strPattern, sAllFileNames)
                Next
            End If


        Catch
        End Try

    End Sub

    Private Sub dgvSearchFolders_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles UserDGV1_SearchFolders.DataGridView_CellContentClick
        ' Header cells have index -1, so only clicks on data cells open the path held in column 0.
        If (e.RowIndex >= 0) And (e.ColumnIndex >= 0) Then 'we are clicking on a file 
            Try
                ' Opens the file with its shell association; a missing file, a missing app or an
                ' empty cell (Nothing.ToString) throws and is ignored.
                System.Diagnostics.Process.Start(UserDGV1_SearchFolders.DataGridView1.Rows(e.RowIndex).Cells(0).Value.ToString)
            Catch ex As Exception
                'SAy nothing
            End Try
        End If
    End Sub

#End Region


#Region "Features"

    Private Sub PrintOrConvertAllOpenedFiles()

        ' Same logic as PrintOrConvertSearchFolders, reading the same counters.
        If TabPrintConvertZip.SelectedTab.Text = "Print" AndAlso m_lFilesFound > 0 Then
            Spooling()
        End If

        ToolStripStatusLabel1.Text = "Finished"

        MsgBox("Finished processing: " & m_lFilesFound & " documents" & vbLf _
        & "Skipped: " & m_lFilesNotFound)

    End Sub

    Private Sub Spooling()

        ' The plot path is a plain concatenation, so m_sSpoolPath has to end with a separator for
        ' the name to land inside that folder.
        If System.IO.File.Exists(m_sSpoolPath & m_sSplicedFileName) Then
            clsPrint.SendFileToPrinter(lstPlotDevices.Text, m_sSpoolPath & m_sSplicedFileName, 1)
            ' Forcing collection and finalizers lets any unreferenced object still holding the
            ' spool file release it before the delete.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            System.IO.File.Delete(m_sSpoolPath & m_sSplicedFileName)
        Else
            Throw New Exception("Error! Plot file not found. Verify that the selected plotter functions correctly.")
        End If

    End Sub

#End Region


#Region "Form Subs"

    Private Sub btnExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnExit.Click
        ' btnExit has two roles: as Cancel it re-enables the form and restores the Exit label that
        ' RecursiveSearch waits for; as Exit it ends the application.
        If btnExit.Text = "Cancel" Then
            EnableInterface()
            btnExit.Text = "Exit"

        Else
            Application.Exit()
        End If

    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Saves the form settings and logs the shutdown before the form goes away.
        m_cMainFormSettings.SaveFormSettings(Me)
        GC.Collect()
        Base.clsLogToFile.WriteToErrorLog(Base.clsLogToFile.Title.CLOSED_PROGRAM, "", "")

    End Sub

    Private Sub DisableInterface()
        ' Only the form's direct child controls of the listed types are disabled; controls nested
        ' inside panels or tabs keep their own state.
        For Each ctrControl As Control In Controls
            If TypeOf ctrControl Is Button Or TypeOf ctrControl Is ListBox Or TypeOf ctrControl Is TextBox _
            Or TypeOf ctrControl Is CheckBox Or TypeOf ctrControl Is DataGridView Or TypeOf ctrControl Is GroupBox Then
                ctrControl.Enabled = False
            End If
        Next

        Cursor.Current = Cursors.WaitCursor
    End Sub

    Private Sub EnableInterface()
        ' Only Tag is set here; btnExit.Text, which RecursiveSearch and btnExit_Click read, keeps
        ' whatever label the caller gave it.
        btnExit.Tag = "Exit"
        ' Re-enables every direct child control, whatever its type.
        For Each ctrControl As Control In Controls
            ctrControl.Enabled = True
        Next

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub dgvDragDrop_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles UserDGV_DragDrop.DataGridView_CellContentClick
        If (e.RowIndex >= 0) And (e.ColumnIndex >= 0) Then 'we are clicking on a file 
            Try
                ' Same behaviour as the search-folders grid: opens the path in column 0 and
                ' ignores any failure.
                System.Diagnostics.Process.Start(UserDGV_DragDrop.DataGridView1.Rows(e.RowIndex).Cells(0).Value.ToString)
            Catch ex As Exception
                'SAy nothing
            End Try
        End If
    End Sub


    Private Sub Image1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Image1.Click
        System.Diagnostics.Process.Start("http://www.vendor.example")
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        System.Diagnostics.Process.Start("http://www.vendor.example")
    End Sub

    Private Sub PrintConvert_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPrintConvertZip.SelectedIndexChanged
        ' Print-only option groups follow the selected tab; lstPlotDevices is switched on here and
        ' is not switched off in the other branch.
        If TabPrintConvertZip.SelectedTab.Text = "Print" Then
            lstPlotDevices.Enabled = True
            grpPrintModelOptions.Enabled = True
            GroupBox6.Enabled = True
            GroupBox7.Enabled = True
            GroupBox8.Enabled = True
        Else
            grpPrintModelOptions.Enabled = False
            GroupBox6.Enabled = False
            GroupBox7.Enabled = False
            GroupBox8.Enabled = False
        End If
    End Sub

    Private Sub chkScaleToFit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkScaleToFit.CheckedChanged
        ' A manual scale is editable only while scale-to-fit is off.
        txtScale.Enabled = Not chkScaleToFit.Checked
    End Sub

    Private Sub TableLayoutPanel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TableLayoutPanel1.Click, PictureBox1.Click
        ' Clicking a collapsed panel or its picture widens it to at least 465 px; a wider panel is
        ' left as it is.
        If TableLayoutPanel1.Width < 465 Then TableLayoutPanel1.Width = 465
    End Sub

    Private Sub lblHide1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHide1.Click
        ' Collapses the panel to a 22 px strip, which can be clicked to expand it again.
        TableLayoutPanel1.Width = 22
    End Sub

    Private Sub TableLayoutPanel2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TableLayoutPanel2.Click, PictureBox2.Click
        If TableLayoutPanel2.Width < 465 Then TableLayoutPanel2.Width = 465
    End Sub

    Private Sub lblHide2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHide2.Click
        TableLayoutPanel2.Width = 22
    End Sub

    Private Sub TableLayoutPanel3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TableLayoutPanel3.Click, PictureBox3.Click
        If TableLayoutPanel3.Width < 465 Then TableLayoutPanel3.Width = 465
    End Sub

    Private Sub lblHide3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHide3.Click
        TableLayoutPanel3.Width = 22
    End Sub

#End Region

#Region "Zip"

    Private Sub btnSelectZipFileLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectZipFileLocation.Click
        Dim result As System.Windows.Forms.DialogResult
        Dim sFolder As String = txtZipFileLocation.Text
        FolderBrowserDialog1.ShowNewFolderButton = True
        ' Only OK is accepted, and the result always gets a trailing backslash, e.g. C:\Out
        ' becomes C:\Out\, while C:\ is kept as it is.
        If Len(sFolder) <> 0 Then FolderBrowserDialog1.SelectedPath = sFolder
        FolderBrowserDialog1.Description = "Select a Folder"
        result = FolderBrowserDialog1.ShowDialog()
        If result = DialogResult.OK Then
            sFolder = FolderBrowserDialog1.SelectedPath
            If Mid(sFolder, Len(sFolder), 1) <> "\" Then sFolder = FolderBrowserDialog1.SelectedPath & "\"
            txtZipFileLocation.Text = sFolder
        End If
    End Sub

    Private Sub radUseInitialFileLocationZip_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles radUseInitialFileLocationZip.CheckedChanged
        ' When archives go next to the original files, no target folder is needed.
        If radUseInitialFileLocationZip.Checked = True Then
            txtZipFileLocation.Enabled = False
        Else
            txtZipFileLocation.Enabled = True
        End If
    End Sub

    Public Sub Event_DoneWithFile(ByVal iFileCount As Integer, ByVal strFileName As String) Handles m_cZip.DoneWithFile
    End Sub

    Private Sub chkZipFilesIndividually_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkZipFilesIndividually.CheckedChanged
        ' Zipping files one by one needs no single archive name.
        txtZipFileName.Enabled = Not chkZipFilesIndividually.Checked
        If chkZipFilesIndividually.Checked = False Then
            ' When individual zipping is turned off, the folder option is forced on.
            radUseFolderZip.Checked = Not chkZipFilesIndividually.Checked
        End If
        ' Called directly so txtZipFileLocation follows the radio state even if no CheckedChanged
        ' event fired; the handler ignores its arguments.
        radUseInitialFileLocationZip_CheckedChanged(Nothing, Nothing)
        ' Keeping files in their original location is offered only when each file is zipped on its
        ' own.
        radUseInitialFileLocationZip.Enabled = chkZipFilesIndividually.Checked
    End Sub

#End Region


#Region "Draw Gradient"

    ''' <summary>
    ''' Caller must be a Control, or CType throws. The brush and graphics are created on every paint
    ''' of an area that is not empty and disposed at the end.
    ''' </summary>
    Sub DrawGradient(ByVal UpperColor As Color, ByVal LowerColor As Color, ByVal Caller As Object)
        ' Declare A LinearGradientBrush
        Dim Ctrl As Control = CType(Caller, Control)
        ' A minimized or fully shrunk control has nothing to paint, and the brush throws on an empty rectangle.
        If Ctrl.DisplayRectangle.Width = 0 OrElse Ctrl.DisplayRectangle.Height = 0 Then Exit Sub

        ' The gradient runs top to bottom from UpperColor to LowerColor across the client display
        ' area.
        Dim G As New System.Drawing.Drawing2D.LinearGradientBrush(Ctrl.DisplayRectangle, UpperColor, LowerColor, Drawing2D.LinearGradientMode.Vertical)
        ' Create An Instance Of The Form's Graphics Object
        Dim Surface As Graphics = Ctrl.CreateGraphics()
        ' Paint A Rectangle To The Graphics Surrface Area
        Surface.FillRectangle(G, Ctrl.DisplayRectangle)
        ' Release Resources
        G.Dispose()
        Surface.Dispose()
    End Sub

    Private Sub Form1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' The sender is the form itself, so the Control cast in DrawGradient succeeds.
        DrawGradient(Color.CornflowerBlue, Color.White, sender)
    End Sub

#End Region

End Class
