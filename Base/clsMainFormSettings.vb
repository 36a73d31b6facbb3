''' <summary>
''' Keeps a form's location and the state of its check boxes, radio buttons and text boxes in a
''' per-user settings file, one "name=value" line each.
''' </summary>
Public Class clsMainFormSettings

    Private ReadOnly m_sFileName As String = clsUtil.GetUserDataFile("MainFormSettings.txt")

    ''' <summary>
    ''' True while no settings were saved for this user on this PC.
    ''' </summary>
    Public ReadOnly Property FirstRunOnThisPC() As Boolean
        Get
            Return Not System.IO.File.Exists(m_sFileName)
        End Get
    End Property

    Public Sub LoadFormSettings(ByVal frm As Form)
        If FirstRunOnThisPC Then Exit Sub
        For Each sLine As String In System.IO.File.ReadAllLines(m_sFileName)
            Dim iPos As Integer = sLine.IndexOf("=")
            If iPos < 1 Then Continue For
            Dim sName As String = sLine.Substring(0, iPos), sValue As String = sLine.Substring(iPos + 1)
            If sName = "$Location" Then
                Dim asXY() As String = sValue.Split(","c)
                frm.Location = New Point(CInt(asXY(0)), CInt(asXY(1)))
                Continue For
            End If
            Dim aFound() As Control = frm.Controls.Find(sName, True)
            If aFound.Length = 0 Then Continue For
            If TypeOf aFound(0) Is CheckBox Then
                DirectCast(aFound(0), CheckBox).Checked = CBool(sValue)
            ElseIf TypeOf aFound(0) Is RadioButton Then
                ' Checking one radio button unchecks the others of its group.
                If CBool(sValue) Then DirectCast(aFound(0), RadioButton).Checked = True
            ElseIf TypeOf aFound(0) Is TextBox Then
                aFound(0).Text = sValue
            End If
        Next
    End Sub

    Public Sub SaveFormSettings(ByVal frm As Form)
        Dim oLines As New List(Of String)
        oLines.Add("$Location=" & frm.Location.X & "," & frm.Location.Y)
        AddControls(frm, oLines)
        System.IO.File.WriteAllLines(m_sFileName, oLines.ToArray)
    End Sub

    Private Sub AddControls(ByVal oParent As Control, ByVal oLines As List(Of String))
        For Each oControl As Control In oParent.Controls
            If TypeOf oControl Is CheckBox Then
                oLines.Add(oControl.Name & "=" & DirectCast(oControl, CheckBox).Checked)
            ElseIf TypeOf oControl Is RadioButton Then
                oLines.Add(oControl.Name & "=" & DirectCast(oControl, RadioButton).Checked)
            ElseIf TypeOf oControl Is TextBox AndAlso Not DirectCast(oControl, TextBox).Multiline Then
                oLines.Add(oControl.Name & "=" & oControl.Text)
            End If
            AddControls(oControl, oLines)
        Next
    End Sub

End Class
