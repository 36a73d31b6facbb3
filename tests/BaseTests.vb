Imports System.IO

''' <summary>
''' The file lists, the form settings, the log and the error reports (the Base library) as Form1 uses
''' them.
''' </summary>
Public Class BaseTests

    ''' <summary>
    ''' Selects the third page of the print, convert and zip tabs, asks for one zip per file placed
    ''' in that file's own folder, and starts the batch. The tests read the outcome from the
    ''' statuses and from the .zip files that appear.
    ''' </summary>
    Private Shared Sub ZipIndividuallyBesideSources(ByVal f As Form1)
        f.TabPrintConvertZip.SelectTab(2)
        f.chkZipFilesIndividually.Checked = True
        f.radUseInitialFileLocationZip.Checked = True
        f.btnStartBatch.PerformClick()
    End Sub

    <Fact>
    Public Sub DroppedFilesAreListedAndADoubleClickRemovesOne()
        Using h As New Harness
            Dim sPlan As String = h.WriteFile("plan.dgn"), sSite As String = h.WriteFile("site.dgn")
            Dim dgv As DataGridView = h.Form.UserDGV_DragDrop.DataGridView1
            ' Calls the grid's protected OnDragDrop with a FileDrop DataObject of two paths, as a
            ' real drop would. Both files become rows, so RowCount is 2.
            Harness.CallPrivate(dgv, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {sPlan, sSite}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
            Assert.Equal(2, dgv.RowCount)
            ' A double-click on cell (0, 0) removes the first row. plan.dgn goes and site.dgn
            ' moves up to row 0.
            Harness.CallPrivate(dgv, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, 0))
            Assert.Equal(sSite, dgv.Rows(0).Cells(0).Value)

            ' Only the rows still listed are batched, so one status is expected and only site.zip
            ' may appear.
            ZipIndividuallyBesideSources(h.Form)

            Assert.Equal(New String() {"Zipped OK."}, h.Statuses)
            Assert.False(File.Exists(Path.ChangeExtension(sPlan, "zip")))
            Assert.True(File.Exists(Path.ChangeExtension(sSite, "zip")))
        End Using
    End Sub

    <Fact>
    Public Sub SelectFolderListsTheDesignFilesWithAndWithoutSubfolders()
        Using h As New Harness
            Dim sPlan As String = h.WriteFile("tree/plan.dgn"), sSite As String = h.WriteFile("tree/sub/site.dgn")
            h.WriteFile("tree/notes.txt")
            ' An existing folder with no design files in it, used at the end of this test.
            Directory.CreateDirectory(Path.Combine(h.Folder, "empty"))
            ' The folder browser opens on the folder in the box; OK takes it.
            h.OnDialog = Function(oForm) Harness.GetPrivate(h.Form.FolderBrowserDialog1, "form") Is oForm AndAlso SetResult(oForm, DialogResult.OK)
            Dim dgv As DataGridView = h.Form.UserDGV1_SearchFolders.DataGridView1
            h.Form.TabFileSelection.SelectTab(2)
            ' Full paths are compared, so the check holds whatever separators or relative form the
            ' grid stores.
            Dim Listed = Function() (From oRow As DataGridViewRow In dgv.Rows Select Path.GetFullPath(CStr(oRow.Cells(0).Value))).ToArray

            h.Form.txtSelectFolder_SearchFoldersTab.Text = Path.Combine(h.Folder, "tree")
            h.Form.btnSelectFolder_SearchFoldersTab.PerformClick()
            ' Without subfolders only tree/plan.dgn is listed. notes.txt is left out because it is
            ' not a .dgn.
            Assert.Equal(New String() {sPlan}, Listed())

            ' Clears the grid so the second search's result is checked on its own.
            dgv.Rows.Clear()
            h.Form.chkUseSubFolders.Checked = True
            h.Form.btnSelectFolder_SearchFoldersTab.PerformClick()
            Assert.Equal(New String() {sPlan, sSite}, Listed())

            h.Form.txtSelectFolder_SearchFoldersTab.Text = Path.Combine(h.Folder, "empty")
            h.Form.btnSelectFolder_SearchFoldersTab.PerformClick()
            ' A folder with nothing to list gives this message instead of rows.
            Assert.Contains("No MicroStation documents found in the specified folder.", h.Messages)
            ' The grid keeps its two rows, so a search that finds nothing neither clears nor adds
            ' rows.
            Assert.Equal(2, dgv.RowCount)
        End Using
    End Sub

    <Fact>
    Public Sub SelectFilesAddsTheChosenFiles()
        Using h As New Harness
            Dim asFiles() As String = {h.WriteFile("a.dgn"), h.WriteFile("b.dgn")}
            ' The file dialog opens in the folder in the box; the two names are typed and opened.
            h.Form.txtSelectFiles_SearchFoldersTab.Text = h.Folder
            ' Handles only the OpenFileDialog's own form, reaching its private form and controls
            ' by name. Any other dialog gets False.
            h.OnDialog = Function(oForm)
                             If Harness.GetPrivate(h.Form.OpenFileDialog1, "form") IsNot oForm Then Return False
                             ' Two quoted names separated by a space select both files at once,
                             ' relative to the folder that was put in the box.
                             CType(Harness.GetPrivate(h.Form.OpenFileDialog1, "fileNameComboBox"), ComboBox).Text = """a.dgn"" ""b.dgn"""
                             CType(Harness.GetPrivate(h.Form.OpenFileDialog1, "openSaveButton"), Button).PerformClick()
                             Return True
                         End Function
            h.Form.TabFileSelection.SelectTab(2)
            h.Form.btnSelectFiles_SearchFoldersTab.PerformClick()
            Dim dgv As DataGridView = h.Form.UserDGV1_SearchFolders.DataGridView1
            ' Both files come back as full paths, in the typed order a.dgn then b.dgn.
            Assert.Equal(asFiles, (From oRow As DataGridViewRow In dgv.Rows Select CStr(oRow.Cells(0).Value)).ToArray)
        End Using
    End Sub

    ''' <summary>
    ''' Setting DialogResult closes the modal dialog with that result. Returning True lets the call
    ''' sit at the end of an AndAlso chain in an OnDialog lambda.
    ''' </summary>
    Private Shared Function SetResult(ByVal oForm As Form, ByVal eResult As DialogResult) As Boolean
        oForm.DialogResult = eResult
        Return True
    End Function

    <Fact>
    Public Sub OptionsAndPlaceComeBackAndTheInstructionsStartCollapsed()
        ' Kept outside the first Using so the second Harness is given the same user folder and can
        ' see the saved settings.
        Dim sUser As String
        Using h As New Harness
            sUser = Path.Combine(h.Folder, "user")
            ' First run: the instructions are open and the defaults are set.
            Assert.True(h.Form.Controls("TableLayoutPanel1").Width > 22)
            ' First-run defaults: DWG off and conversion output beside the source files.
            Assert.False(h.Form.chkSaveToDWG.Checked)
            Assert.True(h.Form.radUseInitialFileLocationConvertion.Checked)
            ' These changes must be present again when the form is next created with the same user
            ' folder.
            h.Form.chkSaveToDXF.Checked = True
            h.Form.radUseFolderConvertion.Checked = True
            h.Form.txtZipFileName.Text = "weekly"
            h.Form.Location = New Point(40, 50)
        End Using
        Using h As New Harness(True, sUser)
            Assert.True(h.Form.chkSaveToDXF.Checked)
            Assert.True(h.Form.radUseFolderConvertion.Checked)
            Assert.Equal("weekly", h.Form.txtZipFileName.Text)
            Assert.Equal(New Point(40, 50), h.Form.Location)
            ' On the second run all three instruction panels start collapsed to a width of 22,
            ' whereas the first run had panel 1 wider than that.
            For Each sPanel As String In {"TableLayoutPanel1", "TableLayoutPanel2", "TableLayoutPanel3"}
                Assert.Equal(22, h.Form.Controls(sPanel).Width)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub StartAndExitAreLoggedAndAnErrorIsShownAndSaved()
        Using h As New Harness(False)
            ' A damaged trial file makes the start fail inside Form1_Load, which reports it and goes on.
            File.WriteAllText(t.DataFile("Trial.txt"), "damaged")
            Using f As New Form1
                Harness.Show(f)
                Assert.True(f.Visible)
                f.Close()
            End Using
            Assert.Contains(h.Messages, Function(s) s.StartsWith("An error occurred: "))
            ' Exactly one Error_*.txt must be written, and it names the computer.
            Dim asErrors() As String = Directory.GetFiles(Application.UserAppDataPath, "Error_*.txt")
            Assert.Contains("Computer: " & Environment.MachineName, File.ReadAllText(Assert.Single(asErrors)))
            Dim asLog() As String = File.ReadAllLines(Path.Combine(Application.UserAppDataPath, "Log.txt"))
            ' Each log line is tab-separated with the event in its second field. Exactly two
            ' events are expected, start then close, even though the start failed.
            Assert.Equal({"ProgramStart", "CLOSED_PROGRAM"}, (From s In asLog Select s.Split(ControlChars.Tab)(1)).ToArray)
        End Using
    End Sub

    <Theory>
    <InlineData("/data/plans", "", "/data/plans/")>
    <InlineData("C:\plans", "\", "C:\plans\")>
    <InlineData("C:\plans\", "/", "C:\plans\")>
    <InlineData("/data/plans/", "\", "/data/plans/")>
    Public Sub PathsEndInOneSeparator(ByVal sPath As String, ByVal sSeparator As String, ByVal sExpected As String)
        ' An existing trailing "\" or "/" is kept even when it differs from sSeparator. A path
        ' without one gets sSeparator, or "/" when sSeparator is empty.
        Assert.Equal(sExpected, Base.clsUtil.Path_FixTrailingSeparator(sPath, sSeparator))
    End Sub

    <Fact>
    Public Sub AGridBecomesATableWithItsColumnNamesAndRows()
        Using dgv As New DataGridView
            ' The column's Name is "Path and File Name" and its header text is "Header". The table
            ' must take the Name.
            dgv.Columns.Add("Path and File Name", "Header")
            dgv.Rows.Add("a.dgn")
            dgv.Rows.Add("b.dgn")
            Dim dt As DataTable = Base.clsDataSetUtility.DgvToDt(dgv)
            Assert.Equal("Path and File Name", dt.Columns(0).ColumnName)
            Assert.Equal({"a.dgn", "b.dgn"}, (From dr As DataRow In dt.Rows Select CStr(dr("Path and File Name"))).ToArray)
        End Using
    End Sub

End Class
