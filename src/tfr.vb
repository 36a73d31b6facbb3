Imports System.Security.Cryptography

''' <summary>
''' The registration dialog: shows the trial's days left and takes a registration key for this PC.
''' A key is the vendor's RSA signature (SHA-256, Base64) of this PC's name; only the public half of
''' the vendor's key is here, to check it.
''' </summary>
Public Class tfr
    Inherits Form

    Private Const VENDOR_PUBLIC_KEY As String = "<RSAKeyValue><Modulus>xXiW1BCk4Zwc1XLQUV4bklwjODfpJoIKpTPOzwEBx6bmWwkH162pKZegZPYj9rklH4m92vNH+iVWLER2cGsPF8pwXc0L9AS4jy8n7izdIkzSksiMzz7VJYvAeFl5Zc+D61Im9Nhx3Cc0JIwhsuZkqn2hA6KU2FAF+s/b23rH/PU=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

    Friend WithEvents lblDaysLeft As New Label
    Friend WithEvents txtKey As New TextBox
    Friend WithEvents btnRegister As New Button
    Friend WithEvents btnClose As New Button

    Public Sub New()
        Text = "Register"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 120)
        lblDaysLeft.SetBounds(12, 12, 396, 36)
        txtKey.SetBounds(12, 52, 396, 20)
        btnRegister.SetBounds(252, 84, 75, 23)
        btnRegister.Text = "Register"
        btnClose.SetBounds(333, 84, 75, 23)
        btnClose.Text = "Close"
        Controls.AddRange(New Control() {lblDaysLeft, txtKey, btnRegister, btnClose})
        AcceptButton = btnRegister
        CancelButton = btnClose
    End Sub

    Private Sub tfr_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        lblDaysLeft.Text = If(t.lZileramase > 0, "Days left in the trial: " & t.lZileramase, "The trial is over.") & vbCrLf & _
            "Enter the registration key for this PC (" & Environment.MachineName & "):"
    End Sub

    Private Sub btnRegister_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRegister.Click
        If Not KeyFitsThisPC(txtKey.Text) Then
            MsgBox("This registration key is not valid for this PC.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        System.IO.File.WriteAllText(t.DataFile("Registration.key"), txtKey.Text.Trim)
        MsgBox("Thank you for registering!")
        Close()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' True when sKey is the vendor's signature of this PC's name. An empty key makes Mono's VerifyData
    ''' throw IndexOutOfRangeException; it is refused like any wrong key.
    ''' </summary>
    Friend Shared Function KeyFitsThisPC(ByVal sKey As String) As Boolean
        Try
            Using oRsa As New RSACryptoServiceProvider
                oRsa.FromXmlString(VENDOR_PUBLIC_KEY)
                Return oRsa.VerifyData(System.Text.Encoding.UTF8.GetBytes(Environment.MachineName.ToUpperInvariant), "SHA256", Convert.FromBase64String(sKey.Trim))
            End Using
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is CryptographicException _
                                   OrElse TypeOf ex Is IndexOutOfRangeException
            Return False
        End Try
    End Function

End Class
