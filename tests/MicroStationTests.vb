Imports System.IO

''' <summary>
''' The Print, Convert and Active Document batches, driven through Form1 against the MicroStation
''' stand-in, whose keyin log tells what the program sent.
''' </summary>
Public Class MicroStationTests

    ' Models of a design file, its first (the active one once opened) a sheet.
    Private Const MODELS As String = "1 Sheet A" & vbLf & "0 Plan" & vbLf & "3 Detail" & vbLf & "1 Sheet B" & vbLf & "0 Site"

    ''' <summary>
    ''' Single throws when no page, or more than one page, carries the text, so a renamed or
    ''' duplicated tab fails here instead of quietly selecting another page.
    ''' </summary>
    Private Shared Sub SelectTab(ByVal tc As TabControl, ByVal sText As String)
        tc.SelectedTab = tc.TabPages.Cast(Of TabPage).Single(Function(p) p.Text = sText)
    End Sub

    ''' <summary>
    ''' Lists the files on the Drag and Drop tab.
    ''' </summary>
    Private Shared Sub ListFiles(ByVal h As Harness, ByVal ParamArray asFiles() As String)
        ' The Drag and Drop tab is selected before the rows are added. The file names go into the
        ' grid as they are, without any existence check, which lets a test list a path that was
        ' never written.
        SelectTab(h.Form.TabFileSelection, "Drag and Drop")
        For Each sFile As String In asFiles
            h.Form.UserDGV_DragDrop.DataGridView1.Rows.Add(sFile)
        Next
    End Sub

    ''' <summary>
    ''' The Print tab with printer "Plotter" and media size "A4" picked (no CUPS queue needed).
    ''' </summary>
    Private Shared Sub PickPrinter(ByVal h As Harness)
        SelectTab(h.Form.TabPrintConvertZip, "Print")
        ' Items.Add returns the index of the item it appended, so each list selects exactly the
        ' entry this line added.
        h.Form.lstPlotDevices.SelectedIndex = h.Form.lstPlotDevices.Items.Add("Plotter")
        h.Form.lstMediaSizes.SelectedIndex = h.Form.lstMediaSizes.Items.Add("A4")
    End Sub

    ''' <summary>
    ''' Builds one expected log line in the log's own layout. GetFullPath makes the path absolute,
    ''' so it compares equal to the path the program sends. Example: Line(sA, "Plan", "print
    ''' execute") gives the full path of a.dgn, a TAB, "Plan", a TAB, then "print execute".
    ''' </summary>
    Private Shared Function Line(ByVal sFile As String, ByVal sModel As String, ByVal sKeyin As String) As String
        Return Path.GetFullPath(sFile) & vbTab & sModel & vbTab & sKeyin
    End Function

    ''' <summary>
    ''' The log lines of printing sFile: printer and paper, then one execute per model.
    ''' </summary>
    Private Shared Function Printed(ByVal sFile As String, ByVal ParamArray asModels() As String) As String()
        ' The printer and paper keyins are expected under "Sheet A", the first model in MODELS.
        ' The executes follow in the order the models are given. Example: Printed(sA, "Plan",
        ' "Site") gives four lines: printer, paper, then Plan's execute and Site's execute.
        Return {Line(sFile, "Sheet A", "print printername Plotter"), Line(sFile, "Sheet A", "print papername A4")} _
            .Concat(asModels.Select(Function(m) Line(sFile, m, "print execute"))).ToArray
    End Function

    ''' <summary>
    ''' The keyins sent, with "\" read as "/".
    ''' </summary>
    Private Shared Function Sent(ByVal h As Harness) As String()
        ' Turning every backslash into a slash lets the expected lines, built with Path functions,
        ' match whichever separator the program writes.
        Return h.Keyins().Select(Function(s) s.Replace("\"c, "/"c)).ToArray
    End Function

    ''' <summary>
    ''' Each option's expected models follow the leading field of each line of MODELS. Option22
    ''' expects the two models marked 0, Option23 the one marked 3 and Option24 the two marked 1.
    ''' Option25 expects all five in file order, and Option21 only the first model.
    ''' </summary>
    <Theory>
    <InlineData("Option21", "Sheet A")>
    <InlineData("Option22", "Plan|Site")>
    <InlineData("Option23", "Detail")>
    <InlineData("Option24", "Sheet A|Sheet B")>
    <InlineData("Option25", "Sheet A|Plan|Detail|Sheet B|Site")>
    Public Sub PrintSendsPrinterPaperAndOneExecutePerChosenModelOfEachFile(ByVal sOption As String, ByVal sModels As String)
        Using h As New Harness
            h.StartUstation()
            ' Both files hold the same models, so their expected keyins differ only in the path.
            Dim sA As String = h.WriteFile("a.dgn", MODELS), sB As String = h.WriteFile("b.dgn", MODELS)
            ListFiles(h, sA, sB)
            PickPrinter(h)
            ' The radio button is found by name among the group's controls. DirectCast throws if
            ' that control is missing or is not a RadioButton.
            DirectCast(h.Form.grpPrintModelOptions.Controls(sOption), RadioButton).Checked = True
            ' PerformClick runs the whole batch before it returns, so dStart and the later Now
            ' bracket every date the batch writes.
            Dim dStart As Date = Now
            h.Form.btnStartBatch.PerformClick()

            Dim asModels() As String = sModels.Split("|"c)
            ' All of a.dgn's keyins must come before any of b.dgn's, which requires the files to
            ' be handled one at a time, in list order.
            Assert.Equal(Printed(sA, asModels).Concat(Printed(sB, asModels)), Sent(h))
            Assert.Equal({"Printed OK.", "Printed OK."}, h.Statuses())
            For Each oRow As DataGridViewRow In h.Form.UserDGV1_BatchResults.DataGridView1.Rows
                ' The lower bound sits one second before dStart, so a date stored with less
                ' precision than Now still passes.
                Assert.InRange(CDate(oRow.Cells("Date").Value), dStart.AddSeconds(-1), Now)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PrintSkipsAMissingFileAndPrintsTheOthers()
        Using h As New Harness
            h.StartUstation()
            Dim sA As String = h.WriteFile("a.dgn", MODELS), sB As String = h.WriteFile("b.dgn", MODELS)
            ' The absent file sits between the two real ones. Its row must read "File not found.",
            ' and the batch must still go on to b.dgn.
            ListFiles(h, sA, Path.Combine(h.Folder, "missing.dgn"), sB)
            PickPrinter(h)
            h.Form.btnStartBatch.PerformClick()

            Assert.Equal({"Printed OK.", "File not found.", "Printed OK."}, h.Statuses())
            ' No model option is set here, and the expected keyins show the form's default
            ' printing only the first model of each file.
            Assert.Equal(Printed(sA, "Sheet A").Concat(Printed(sB, "Sheet A")), Sent(h))
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ConvertExportsToEachCheckedFormatBesideTheSourceOrIntoTheFolder(ByVal bIntoFolder As Boolean)
        Using h As New Harness
            h.StartUstation()
            ' The file is written empty. The expected keyins therefore name the model "Default".
            Dim sA As String = h.WriteFile(Path.Combine("src", "a.dgn"))
            Dim sOut As String = Directory.CreateDirectory(Path.Combine(h.Folder, "out")).FullName
            ListFiles(h, sA)
            SelectTab(h.Form.TabPrintConvertZip, "Convert")
            For Each chk As CheckBox In {h.Form.chkSaveToDWG, h.Form.chkSaveToDXF, h.Form.chkSaveToV7, h.Form.chkSaveToV8}
                chk.Checked = True
            Next
            If bIntoFolder Then
                h.Form.radUseFolderConvertion.Checked = True
                ' The folder text ends with a separator. The expected target is the folder joined
                ' with "a", so the program must append the base name directly.
                h.Form.txtConvertedFileLocation.Text = sOut & "/"
            Else
                h.Form.radUseInitialFileLocationConvertion.Checked = True
            End If
            h.Form.btnStartBatch.PerformClick()

            ' The target is the source's name without its extension, placed either in the chosen
            ' folder or in the source's own folder. Example: src/a.dgn converted in place gives
            ' the folder's src/a. The V7 and V8 exports add _v7 and _v8 to it, while DWG and DXF
            ' use the bare name.
            Dim sTarget As String = Path.Combine(If(bIntoFolder, sOut, Path.GetDirectoryName(sA)), "a")
            Dim asKeyins() As String = {"dwg " & sTarget, "dxf " & sTarget, "v7 " & sTarget & "_v7", "v8 " & sTarget & "_v8"}
            ' One export keyin per checked box, expected in the order dwg, dxf, v7, v8.
            Assert.Equal(asKeyins.Select(Function(s) Line(sA, "Default", "export " & s)), Sent(h))
            Assert.Equal({"Converted OK."}, h.Statuses())
        End Using
    End Sub

    <Fact>
    Public Sub PrintOnActiveDocumentPrintsMicroStationsActiveFile()
        Using h As New Harness
            h.StartUstation()
            Dim sActive As String = h.WriteFile("active.dgn", MODELS)
            ' The Harness constructor clears this variable, so setting it here, after the
            ' constructor has run, makes active.dgn the file the keyins are logged against.
            Environment.SetEnvironmentVariable("MICROSTATION_STANDIN_DGN", sActive)
            ' No files are listed. With the Active Document tab selected, the batch must print
            ' that one file.
            SelectTab(h.Form.TabFileSelection, "Active Document")
            PickPrinter(h)
            h.Form.btnStartBatch.PerformClick()

            Assert.Equal(Printed(sActive, "Sheet A"), Sent(h))
            Assert.Equal({"Printed OK."}, h.Statuses())
        End Using
    End Sub

    <Fact>
    Public Sub CancelDuringAPrintBatchLeavesTheNextFilePending()
        Using h As New Harness
            h.StartUstation()
            ' Many models keep the first file printing long enough for the timer to click Cancel.
            Dim sA As String = h.WriteFile("a.dgn", String.Join(vbLf, Enumerable.Range(1, 200).Select(Function(i) "0 M" & i)))
            Dim sB As String = h.WriteFile("b.dgn", MODELS)
            ListFiles(h, sA, sB)
            PickPrinter(h)
            h.Form.Option25.Checked = True
            ' Cancel is clicked only while the exit button reads "Cancel" and the first row
            ' already shows "Printed OK.". The tick reaches this code through the DoEvents the
            ' batch runs.
            h.OnTick = Sub()
                           If h.Form.btnExit.Text = "Cancel" AndAlso h.Statuses().FirstOrDefault = "Printed OK." Then h.Form.btnExit.PerformClick()
                       End Sub
            h.Form.btnStartBatch.PerformClick()

            ' The second row keeps "Pending.", so the cancel stopped the batch before b.dgn
            ' started.
            Assert.Equal({"Printed OK.", "Pending."}, h.Statuses())
            Assert.DoesNotContain(Sent(h), Function(s) s.StartsWith(Path.GetFullPath(sB)))
        End Using
    End Sub

    <Fact>
    Public Sub StartBatchWithoutMicroStationRunningAsksToStartItAndSendsNothing()
        Using h As New Harness
            ' No ustation process is started here, so the batch must refuse to start.
            ListFiles(h, h.WriteFile("a.dgn", MODELS))
            PickPrinter(h)
            h.Form.btnStartBatch.PerformClick()

            ' The harness timer caught this message and cancelled it. No log file is written, so
            ' Keyins returns an empty array, and no result row is added.
            Assert.Contains("Please start MicroStation then try again!", h.Messages)
            Assert.Empty(h.Keyins())
            Assert.Empty(h.Statuses())
        End Using
    End Sub

End Class
