Public Class StartTests

    <Fact>
    Public Sub MainWindowOpensWithTheRegistrationDialogAndTheSplashClosesItself()
        Using h As New Harness(False)
            ' The registration dialog is left open past the splash's two seconds, as a user reading it.
            Dim dOpened As Date = Date.MaxValue
            h.OnDialog = Function(oForm)
                             If dOpened = Date.MaxValue Then dOpened = Now
                             Return Now < dOpened.AddSeconds(2.5)
                         End Function
            ' Splashes of earlier tests stay open where their threads no longer run a message loop.
            Dim aEarlier() As frmSplashScreen = Application.OpenForms.OfType(Of frmSplashScreen).ToArray
            Dim Splashes = Function() Application.OpenForms.OfType(Of frmSplashScreen).Except(aEarlier)
            Using f As New Form1
                Harness.Show(f)
                Assert.Equal({"Register"}, h.Messages.Distinct)
                Assert.True(f.btnr.Visible)
                Assert.Equal("Ready", f.ToolStripStatusLabel1.Text)
                Dim dUntil As Date = Now.AddSeconds(3)
                Do While Splashes().Any And Now < dUntil
                    Application.DoEvents()
                    Threading.Thread.Sleep(20)
                Loop
                Assert.Empty(Splashes())
                f.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TheGradientOfAWindowWithNoHeightIsNotPainted()
        ' As the main window minimized: its client area has no height when it paints.
        Using h As New Harness, oShrunk As New Panel With {.Width = 100, .Height = 0}
            h.Form.DrawGradient(Color.CornflowerBlue, Color.White, oShrunk)
        End Using
    End Sub

End Class
