''' <summary>
''' The splash shown at start: the program's name and version; it closes itself after two seconds.
''' </summary>
Public Class frmSplashScreen
    Inherits Form

    Private WithEvents tmrClose As New Timer With {.Interval = 2000}

    Public Sub New()
        Dim oName As System.Reflection.AssemblyName = GetType(frmSplashScreen).Assembly.GetName()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        ClientSize = New Size(320, 120)
        BackColor = Color.CornflowerBlue
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .ForeColor = Color.White, _
            .Font = New Font(Font.FontFamily, 14, FontStyle.Bold), _
            .Text = oName.Name & vbCrLf & "Ver. " & oName.Version.Major & "." & oName.Version.Minor})
    End Sub

    Private Sub frmSplashScreen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        tmrClose.Start()
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrClose.Tick
        ' While another form is modal, Mono leaves this one open: it is closed on a later tick.
        If Visible Then Close() Else tmrClose.Stop()
    End Sub

End Class
