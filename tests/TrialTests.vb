Imports System.IO

''' <summary>
''' The trial (module t) and the registration dialog (tfr).
''' </summary>
Public Class TrialTests

    Private Shared Function ZipOneFile(ByVal h As Harness) As String
        Dim sPlan As String = h.WriteFile("plan.dgn")
        h.Form.UserDGV_DragDrop.DataGridView1.Rows.Add(sPlan)
        ' Selects the third page by index, the page whose zip options the next two lines set.
        h.Form.TabPrintConvertZip.SelectTab(2)
        h.Form.chkZipFilesIndividually.Checked = True
        h.Form.radUseInitialFileLocationZip.Checked = True
        h.Form.btnStartBatch.PerformClick()
        ' The archive is expected beside the source, with the source's name and a .zip extension.
        Return Path.ChangeExtension(sPlan, "zip")
    End Function

    <Fact>
    Public Sub InsideTheTrialStartBatchRuns()
        Using h As New Harness
            Assert.True(File.Exists(ZipOneFile(h)))
            ' With the fresh per-user folder the Harness gives each run, these are the values
            ' after a single batch: t.lZileramase reads 30, and the second line of Trial.txt reads
            ' "1".
            Assert.Equal(30, t.lZileramase)
            Assert.Equal("1", File.ReadAllLines(t.DataFile("Trial.txt"))(1))
        End Using
    End Sub

    <Fact>
    Public Sub WithTheTrialOverStartBatchOpensTheDialogAndDoesNothingElse()
        ' Harness(False) opens no form, so Trial.txt can be written before Form1 is created and
        ' reads it.
        Using h As New Harness(False)
            ' The first line is a date 31 days back and the second line is "0".
            File.WriteAllLines(t.DataFile("Trial.txt"), {Today.AddDays(-31).ToString("yyyy-MM-dd"), "0"})
            Using f As New Form1
                Harness.Show(f)
                ' Drops the "Register" dialog caught while the form opened, so the next assert
                ' sees only what the batch raised.
                h.Messages.Clear()
                Dim sPlan As String = h.WriteFile("plan.dgn")
                f.UserDGV_DragDrop.DataGridView1.Rows.Add(sPlan)
                f.TabPrintConvertZip.SelectTab(2)
                f.chkZipFilesIndividually.Checked = True
                f.radUseInitialFileLocationZip.Checked = True
                f.btnStartBatch.PerformClick()
                ' The only dialog the batch opens is the registration one, and no archive is
                ' written.
                Assert.Equal({"Register"}, h.Messages)
                Assert.False(File.Exists(Path.ChangeExtension(sPlan, "zip")))
                f.Close()
            End Using
        End Using
    End Sub

    <Theory>
    <InlineData("not a key")>
    <InlineData("")>
    <InlineData("AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA")>
    Public Sub AWrongKeyIsRefused(ByVal sKey As String)
        Using h As New Harness
            Dim bTyped As Boolean = False
            ' The key is typed and Register clicked from the dialog's own loop; the dialog is then
            ' closed once its message has been answered.
            h.OnDialog = Function(oForm)
                             Dim oDialog As tfr = TryCast(oForm, tfr)
                             ' bTyped makes only the first registration dialog get the key. On
                             ' later ticks this returns False, so the timer cancels the dialog
                             ' once its message has been answered.
                             If oDialog Is Nothing OrElse bTyped Then Return False
                             bTyped = True
                             oDialog.txtKey.Text = sKey
                             ' BeginInvoke queues the click, so the timer handler returns first.
                             ' The validation message then opens from the dialog's own loop, and a
                             ' later tick answers it.
                             oDialog.BeginInvoke(New MethodInvoker(AddressOf oDialog.btnRegister.PerformClick))
                             Return True
                         End Function
            h.Form.btnr.PerformClick()
            Assert.Contains("This registration key is not valid for this PC.", h.Messages)
            ' After the refused key, t.ein() must return False and the btnr button must still be
            ' shown.
            Assert.False(t.ein())
            Assert.True(h.Form.btnr.Visible)
        End Using
    End Sub

End Class
