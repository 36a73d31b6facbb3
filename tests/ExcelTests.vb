Imports System.IO

''' <summary>
''' Excel: picking an open workbook, reading the file list from it (Load File List) and exporting the
''' lists and the batch results, through the Excel stand-in.
''' </summary>
Public Class ExcelTests

    ''' <summary>
    ''' Writes the CSV files (name, text, name, text, ...) and makes them the open workbooks.
    ''' </summary>
    Private Shared Sub OpenWorkbooks(ByVal h As Harness, ByVal ParamArray aNamesAndTexts() As String)
        ' aNamesAndTexts must hold name and text pairs, because i steps by 2 and reads i + 1.
        Dim oFiles As New List(Of String)
        For i As Integer = 0 To aNamesAndTexts.Length - 1 Step 2
            oFiles.Add(h.WriteFile(aNamesAndTexts(i), aNamesAndTexts(i + 1)))
        Next
        ' ":" is the Path.PathSeparator that Workbooks splits on here. A new value makes the next
        ' Workbooks read reload the open workbooks from these files.
        Environment.SetEnvironmentVariable("EXCEL_STANDIN_WORKBOOKS", String.Join(":", oFiles))
    End Sub

    ''' <summary>
    ''' Starts a Zip batch (each file zipped beside itself) on the Load File List tab.
    ''' </summary>
    Private Shared Sub StartLoadListBatch(ByVal h As Harness, ByVal sWorkbook As String, ByVal sSheet As String, ByVal sColumn As String, ByVal sRow As String, Optional ByVal sUseFolder As String = Nothing, Optional ByVal bDuplicates As Boolean = True)
        With h.Form
            ' Tab 1 is the Load File List page and tab 2 the Zip page, so the files read from the
            ' workbook are zipped one by one beside themselves.
            .TabFileSelection.SelectTab(1)
            .TabPrintConvertZip.SelectTab(2)
            .chkZipFilesIndividually.Checked = True
            .radUseInitialFileLocationZip.Checked = True
            .txtReadDataFromFile.Text = sWorkbook
            .txtReadSheetNumber.Text = sSheet
            .txtReadLookUpColumn.Text = sColumn
            .txtReadStartAtRow.Text = sRow
            ' Exactly one of the two location options is checked: the use-folder option when
            ' sUseFolder is given, otherwise the paths as written in the sheet.
            .optFileLocationInExcelLoadList.Checked = sUseFolder Is Nothing
            .optUseFolderLoadList.Checked = sUseFolder IsNot Nothing
            .txtUseFolderListTab.Text = sUseFolder
            .optDuplicatesYes.Checked = bDuplicates
            .optDuplicatesNo.Checked = Not bDuplicates
            .btnStartBatch.PerformClick()
        End With
    End Sub

    Private Shared Function Processed(ByVal h As Harness) As String()
        ' The first column of the batch-results grid, one row per file processed, in order.
        Return (From oRow As DataGridViewRow In h.Form.UserDGV1_BatchResults.DataGridView1.Rows Select CStr(oRow.Cells(0).Value)).ToArray
    End Function

    <Fact>
    Public Sub SelectExcelFileListsOpenWorkbooksButPersonalAndPutsTheChosenOneInTheBox()
        Using h As New Harness
            ' PERSONAL.XLS is open too, so the test can check that it is left out of the list.
            OpenWorkbooks(h, "list.csv", "a.dgn", "PERSONAL.XLS", "", "other.csv", "")
            Dim asListed() As String = Nothing
            h.OnDialog = Function(f)
                             Dim frm As FormFoundExelFiles = TryCast(f, FormFoundExelFiles)
                             If frm Is Nothing Then Return False
                             asListed = frm.ListBox1.Items.Cast(Of String).ToArray
                             ' Index 1 picks the second listed name, other.csv, which must then
                             ' appear in the box.
                             frm.ListBox1.SelectedIndex = 1
                             Return True
                         End Function
            h.Form.TabFileSelection.SelectTab(1)
            h.Form.btnSelectExcelFile.PerformClick()
            ' Each entry is the workbook's folder and name joined with "\", and PERSONAL.XLS is
            ' absent.
            Assert.Equal({h.Folder & "\list.csv", h.Folder & "\other.csv"}, asListed)
            Assert.Equal(h.Folder & "\other.csv", h.Form.txtReadDataFromFile.Text)
        End Using
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub LoadFileListReadsTheColumnFromTheStartRowKeepingOrRemovingDuplicates(ByVal bDuplicates As Boolean)
        Using h As New Harness
            Dim a As String = h.WriteFile("a.dgn"), b As String = h.WriteFile("b.dgn")
            ' Column A holds row numbers and column B the header "File" followed by paths. Lines
            ' are joined with vbLf, and a appears twice so the duplicates option has an effect.
            OpenWorkbooks(h, "list.csv", String.Join(vbLf, "1,File", "2," & a, "3," & b, "4," & a))
            ' The named workbook's folder differs from the open list.csv's, so it can only be
            ' matched by file name. Start row 2 skips the header.
            StartLoadListBatch(h, "C:\Lists\list.csv", "1", "B", "2", bDuplicates:=bDuplicates)
            ' With duplicates the list is a, b, a. Without duplicates it is a, b, keeping the
            ' first occurrence in its original order.
            Assert.Equal(If(bDuplicates, {a, b, a}, {a, b}), Processed(h))
            Assert.All(h.Statuses(), Sub(s) Assert.Equal("Zipped OK.", s))
            Assert.True(File.Exists(Path.ChangeExtension(b, "zip")))
        End Using
    End Sub

    <Fact>
    Public Sub LoadFileListJoinsTheNamesToTheUseFolder()
        Using h As New Harness
            h.WriteFile("dgn/a.dgn")
            h.WriteFile("dgn/b.dgn")
            Dim sFolder As String = Path.Combine(h.Folder, "dgn")
            OpenWorkbooks(h, "names.csv", "a.dgn" & vbLf & "b.dgn")
            StartLoadListBatch(h, "names.csv", "1", "A", "1", sUseFolder:=sFolder)
            ' Names read from column A from row 1 are joined to the use-folder with "/".
            Assert.Equal({sFolder & "/a.dgn", sFolder & "/b.dgn"}, Processed(h))
            Assert.Equal({"Zipped OK.", "Zipped OK."}, h.Statuses())
            Assert.True(File.Exists(Path.Combine(sFolder, "a.zip")))
        End Using
    End Sub

    <Theory>
    <InlineData("missing.csv", "1", "The specified Excel file is not open: missing.csv")>
    <InlineData("list.csv", "2", "The specified sheet does not exits: 2")>
    Public Sub LoadFileListStopsOnAWorkbookThatIsNotOpenOrASheetThatDoesNotExist(ByVal sWorkbook As String, ByVal sSheet As String, ByVal sMessage As String)
        Using h As New Harness
            ' The one open workbook has one sheet, Sheet1, so sheet "2" does not exist.
            OpenWorkbooks(h, "list.csv", h.WriteFile("a.dgn"))
            StartLoadListBatch(h, sWorkbook, sSheet, "A", "1")
            Assert.Contains(sMessage, h.Messages)
            ' In both cases the batch stops before any file is processed.
            Assert.Empty(Processed(h))
        End Using
    End Sub

    ''' <summary>
    ''' The rows of the workbook exported last (the highest Book number written into the test's folder).
    ''' </summary>
    Private Shared Function LastExport(ByVal h As Harness) As String()
        ' Sorts by the number after "Book" (Substring(4)) so that Book10 follows Book9.
        ' Workbooks.Add names each new book Book<count + 1>, so the highest number is the latest.
        ' The result is empty when nothing was written.
        Dim sFile As String = Directory.GetFiles(h.Folder, "Book*.csv").OrderBy(Function(s) CInt(Path.GetFileNameWithoutExtension(s).Substring(4))).LastOrDefault
        Return If(sFile Is Nothing, New String() {}, File.ReadAllLines(sFile))
    End Function

    <Fact>
    Public Sub ExportToExcelWritesTheHeaderAndEveryRowOfEachList()
        Using h As New Harness
            Dim a As String = h.WriteFile("a.dgn"), b As String = h.WriteFile("b.dgn")
            With h.Form
                .UserDGV_DragDrop.DataGridView1.Rows.Add(a)
                .UserDGV_DragDrop.DataGridView1.Rows.Add(b)
                .UserDGV1_SearchFolders.DataGridView1.Rows.Add(b)
                .TabFileSelection.SelectTab(0)
                .btnExportToExcelDragDrop.PerformClick()
                ' The header row is the grid's column name, followed by one line per listed file.
                Assert.Equal({"Path and File Name", a, b}, LastExport(h))

                .TabFileSelection.SelectTab(2)
                .btnExportToExcelSearchFolders.PerformClick()
                ' A new, higher-numbered book is written for the second export, because the added
                ' workbooks stay in the shared list.
                Assert.Equal({"Path and File Name", b}, LastExport(h))

                .TabFileSelection.SelectTab(0)
                .TabPrintConvertZip.SelectTab(2)
                .chkZipFilesIndividually.Checked = True
                .radUseInitialFileLocationZip.Checked = True
                .btnStartBatch.PerformClick()
                ' Button1 exports the batch results as Path and File Name, Status and Date.
                .Button1.PerformClick()
            End With
            Dim asRows() As String = LastExport(h)
            Assert.Equal("Path and File Name,Status,Date", asRows(0))
            ' The last field, the date, is cut off because it changes from run to run. What
            ' remains is path and status.
            Assert.Equal({a & ",Zipped OK.", b & ",Zipped OK."}, asRows.Skip(1).Select(Function(s) s.Substring(0, s.LastIndexOf(","c))))
        End Using
    End Sub

    <Fact>
    Public Sub ExportToExcelOfAnEmptyListSaysThereIsNothingToExport()
        Using h As New Harness
            With h.Form
                .TabFileSelection.SelectTab(0)
                .btnExportToExcelDragDrop.PerformClick()
                .TabFileSelection.SelectTab(2)
                .btnExportToExcelSearchFolders.PerformClick()
                ' Shows the batch-results page before exporting its still-empty grid.
                .tabFilesSelection_BatchResults.SelectTab(1)
                .Button1.PerformClick()
            End With
            ' Each of the three exports of an empty list gives the message once, and no Book file
            ' is written.
            Assert.Equal(3, h.Messages.Where(Function(s) s = "There is nothing to export!").Count)
            Assert.Empty(Directory.GetFiles(h.Folder, "Book*.csv"))
        End Using
    End Sub

End Class
