Public Class StartTests

    <Fact>
    Public Sub MainWindowOpensWithTheRegistrationDialogWhileUnregistered()
        Using h As New Harness
            Assert.Contains(h.Messages, Function(s) s = "Register")
            Assert.True(h.Form.btnr.Visible)
            Assert.Equal("Ready", h.Form.ToolStripStatusLabel1.Text)
        End Using
    End Sub

End Class
