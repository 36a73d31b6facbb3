Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Issue "Zip batch: clsZip, and the spool-file helpers of clsPrint": Zip batches from the Drag and
''' Drop list, and the spool files a Print batch clears and creates.
''' </summary>
Public Class ZipTests

    ''' <summary>
    ''' Lists the files on the Drag and Drop list and picks the Zip tab with its options, as a user does.
    ''' </summary>
    Private Shared Sub SetUpZip(ByVal h As Harness, ByVal bIndividually As Boolean, ByVal sFolder As String, ByVal sName As String, ByVal ParamArray asFiles() As String)
        For Each sFile As String In asFiles
            h.Form.UserDGV_DragDrop.DataGridView1.Rows.Add(sFile)
        Next
        ' The Zip page is selected by its object, TabPage8, not by an index.
        h.Form.TabPrintConvertZip.SelectTab(h.Form.TabPage8)
        h.Form.chkZipFilesIndividually.Checked = bIndividually
        ' Nothing selects the source's own folder. Any other value, even an empty string, selects
        ' the folder option with that text.
        If sFolder Is Nothing Then
            h.Form.radUseInitialFileLocationZip.Checked = True
        Else
            h.Form.radUseFolderZip.Checked = True
            h.Form.txtZipFileLocation.Text = sFolder
        End If
        ' An empty name is what the individual runs pass. Only the single-archive case needs a
        ' name.
        h.Form.txtZipFileName.Text = sName
    End Sub

    ''' <summary>
    ''' The archive's entries, each path inside it with its bytes (extracted through ZipFile).
    ''' </summary>
    Private Shared Function ReadZip(ByVal sZip As String) As Dictionary(Of String, Byte())
        ' Extracts into a sibling folder named after the archive. Each ReadZip call in these tests
        ' reads a different archive, so no extraction lands in an earlier one's folder.
        Dim sDir As String = sZip & ".extracted"
        ZipFile.ExtractToDirectory(sZip, sDir)
        ' Substring drops the folder and its separator, leaving the path inside the archive.
        ' Example: a file under plan.zip.extracted named plan.dgn becomes the key "plan.dgn".
        Return Directory.GetFiles(sDir, "*", SearchOption.AllDirectories).ToDictionary(
            Function(s) s.Substring(sDir.Length + 1), Function(s) File.ReadAllBytes(s))
    End Function

    <Fact>
    Public Sub ZipsEachFileIndividuallyBesideItsSource()
        Using h As New Harness
            ' The two sources are in different subfolders, so each archive must land beside its
            ' own source.
            Dim sPlan As String = h.WriteFile("a/plan.dgn", "0 Default" & vbLf & "1 Sheet A")
            Dim sSite As String = h.WriteFile("b/site.dgn", "0 Site")
            SetUpZip(h, True, Nothing, "", sPlan, sSite)
            h.Form.btnStartBatch.PerformClick()

            ' The only dialog is the registration one opened with the form; the batch itself
            ' raises no message.
            Assert.Equal({"Register"}, h.Messages)
            Assert.Equal({"Zipped OK.", "Zipped OK."}, h.Statuses())
            For Each sFile As String In {sPlan, sSite}
                Dim oEntries = ReadZip(Path.ChangeExtension(sFile, "zip"))
                ' Each archive holds one entry, named by the file name alone, with no folder part.
                Assert.Equal({Path.GetFileName(sFile)}, oEntries.Keys.ToArray)
                Assert.Equal(File.ReadAllBytes(sFile), oEntries(Path.GetFileName(sFile)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ZipsEachFileIndividuallyIntoTheChosenFolder()
        Using h As New Harness
            Dim sPlan As String = h.WriteFile("src/plan.dgn", "0 Default")
            ' The folder path ends with a separator, so appending "plan.zip" to it gives the
            ' archive's full name.
            Dim sOut As String = Directory.CreateDirectory(Path.Combine(h.Folder, "out")).FullName & Path.DirectorySeparatorChar
            SetUpZip(h, True, sOut, "", sPlan)
            h.Form.btnStartBatch.PerformClick()

            Assert.Equal({"Zipped OK."}, h.Statuses())
            ' With a folder chosen, nothing is written beside the source.
            Assert.False(File.Exists(Path.ChangeExtension(sPlan, "zip")))
            Assert.Equal(File.ReadAllBytes(sPlan), ReadZip(sOut & "plan.zip")("plan.dgn"))
        End Using
    End Sub

    <Fact>
    Public Sub ZipsAllListedFilesIntoOneNamedArchive()
        Using h As New Harness
            Dim sPlan As String = h.WriteFile("a/plan.dgn", "0 Default")
            Dim sSite As String = h.WriteFile("b/site.dgn", "3 Detail")
            Dim sOut As String = Directory.CreateDirectory(Path.Combine(h.Folder, "out")).FullName & Path.DirectorySeparatorChar
            ' Both files go into a single archive named "batch" in the out folder, and each row
            ' still gets its own status.
            SetUpZip(h, False, sOut, "batch", sPlan, sSite)
            h.Form.btnStartBatch.PerformClick()

            Assert.Equal({"Zipped OK.", "Zipped OK."}, h.Statuses())
            Dim oEntries = ReadZip(sOut & "batch.zip")
            ' The keys are sorted before the compare, so the order of the archive's entries
            ' doesn't matter.
            Assert.Equal({"plan.dgn", "site.dgn"}, oEntries.Keys.OrderBy(Function(s) s).ToArray)
            Assert.Equal(File.ReadAllBytes(sPlan), oEntries("plan.dgn"))
            Assert.Equal(File.ReadAllBytes(sSite), oEntries("site.dgn"))
        End Using
    End Sub

    ''' <summary>
    ''' A listed file that is gone fails its archive: its own one, or the single one of the batch,
    ''' which is then not left behind.
    ''' </summary>
    <Theory>
    <InlineData(True, "Zip Failed.|Zipped OK.", "plan.zip")>
    <InlineData(False, "Zip Failed.|Zip Failed.", "")>
    Public Sub MissingSourceFailsItsArchive(ByVal bIndividually As Boolean, ByVal sStatuses As String, ByVal sArchives As String)
        Using h As New Harness
            Dim sPlan As String = h.WriteFile("plan.dgn", "0 Default")
            ' The absent gone.dgn is listed before plan.dgn, and any archives are written straight
            ' into the test folder.
            SetUpZip(h, bIndividually, h.Folder & "/", "batch", Path.Combine(h.Folder, "gone.dgn"), sPlan)
            h.Form.btnStartBatch.PerformClick()

            ' Individually, only the absent file's row fails. Combined, both rows fail, because
            ' they share one archive.
            Assert.Equal(sStatuses.Split("|"c), h.Statuses())
            ' RemoveEmptyEntries turns "" into an empty array. The combined case therefore expects
            ' no archive left in the test folder, whose top level alone is searched.
            Assert.Equal(sArchives.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries),
                         Directory.GetFiles(h.Folder, "*.zip").Select(Function(s) Path.GetFileName(s)))
        End Using
    End Sub

    ''' <summary>
    ''' A missing archive name or folder stops the batch with its message before anything is zipped.
    ''' </summary>
    <Theory>
    <InlineData(False, "out/", "Please enter the Zip file name.")>
    <InlineData(True, "", "Please select Zip file location.")>
    Public Sub MissingZipSettingStopsWithAMessage(ByVal bIndividually As Boolean, ByVal sFolder As String, ByVal sMessage As String)
        Using h As New Harness
            Dim sPlan As String = h.WriteFile("plan.dgn", "0 Default")
            ' The name case gets a real out folder, so the missing name is the only setting left
            ' unset. The folder case keeps "", which selects the folder option with an empty
            ' location.
            If sFolder <> "" Then sFolder = Path.Combine(h.Folder, sFolder)
            SetUpZip(h, bIndividually, sFolder, "", sPlan)
            h.Form.btnStartBatch.PerformClick()

            Assert.Contains(sMessage, h.Messages)
            Assert.Empty(h.Statuses())
            ' Searches every subfolder, so an archive written anywhere under the test folder fails
            ' this assert.
            Assert.Empty(Directory.GetFiles(h.Folder, "*.zip", SearchOption.AllDirectories))
        End Using
    End Sub

    <Fact>
    Public Sub TwoPrintBatchesLeaveOneSpoolFile()
        Using h As New Harness
            h.StartUstation()
            h.Form.UserDGV_DragDrop.DataGridView1.Rows.Add(h.WriteFile("plan.dgn", "0 Default"))
            h.Form.TabPrintConvertZip.SelectTab(h.Form.TabPage6)
            h.Form.lstPlotDevices.SelectedIndex = h.Form.lstPlotDevices.Items.Add("Plotter")
            h.Form.lstMediaSizes.SelectedIndex = h.Form.lstMediaSizes.Items.Add("A4")
            ' Two batches run back to back on the same form and the same file.
            h.Form.btnStartBatch.PerformClick()
            h.Form.btnStartBatch.PerformClick()

            ' Each batch must send its own execute.
            Assert.Equal(2, h.Keyins().Count(Function(s) s.EndsWith("print execute")))
            ' Exactly one spool file matching the pattern is left in the per-user data folder, so
            ' the second batch clears the first batch's spool file before creating its own.
            Assert.Single(Directory.GetFiles(Application.UserAppDataPath, "$__TEMP__oo*"))
        End Using
    End Sub

End Class
