''' <summary>
''' Picker dialog that, when created, attaches to Excel through Base.clsExcel and lists the full
''' path of each open workbook except PERSONAL.XLS. Choosing an entry stores its path in Tag and
''' closes the dialog with OK, while btnCancel closes it with Cancel, so the caller reads Tag after
''' ShowDialog.
''' </summary>
Public Class FormFoundExelFiles
    Private m_cExcel As Base.clsExcel = New Base.clsExcel
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim aWorkbooks() As Object
        ' On failure the constructor returns early and the list stays empty.
        If m_cExcel.ConnectToExcel(True, True, True, True) <> Base.clsExcel._eRetVal.SUCCEEDED Then
            MsgBox("Excel is not running! Open an Excel file and try again.")
            Exit Sub
        End If
        aWorkbooks = m_cExcel.GetAllWorkbooks

        ' LBound and UBound are used so the loop works whatever base the returned array has.
        For i As Integer = LBound(aWorkbooks) To UBound(aWorkbooks)
            Select Case UCase(aWorkbooks(i).Name)
                Case "PERSONAL.XLS"

                Case Else
                    ListBox1.Items.Add(aWorkbooks(i).Path & "\" & aWorkbooks(i).Name)
            End Select
        Next

    End Sub

    Private Sub FormFoundExelFiles_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TopMost = True
    End Sub

    Private Sub ListBox1_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedValueChanged
        ' A workbook with an empty Path lists as \Book1, so the leading backslash is stripped,
        ' giving Book1.
        If Mid(ListBox1.Text, 1, 1) = "\" Then
            Me.Tag = Mid(ListBox1.Text, 2)
        Else
            Me.Tag = ListBox1.Text
        End If

        ' The dialog closes on the first selection.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
