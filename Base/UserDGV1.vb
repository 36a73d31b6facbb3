''' <summary>
''' A file list: a grid in a frame. Files dropped on the grid, where the form has set its AllowDrop,
''' are added as rows, one path each; a double click on a row removes it.
''' </summary>
Public Class UserDGV1
    Inherits System.Windows.Forms.UserControl

    Public WithEvents GroupBox1 As New GroupBox
    Public WithEvents DataGridView1 As New DataGridView

    Public Event DataGridView_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

    Public Sub New()
        DataGridView1.Dock = DockStyle.Fill
        DataGridView1.Name = "DataGridView1"
        GroupBox1.Dock = DockStyle.Fill
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Controls.Add(DataGridView1)
        Controls.Add(GroupBox1)
    End Sub

    Private Sub DataGridView1_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        RaiseEvent DataGridView_CellContentClick(sender, e)
    End Sub

    Private Sub DataGridView1_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles DataGridView1.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub DataGridView1_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles DataGridView1.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            For Each sFile As String In CType(e.Data.GetData(DataFormats.FileDrop), String())
                DataGridView1.Rows.Add(sFile)
            Next
        End If
    End Sub

    Private Sub DataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        ' Rows of a bound grid (the batch results) belong to their table and stay.
        If e.RowIndex >= 0 AndAlso DataGridView1.DataSource Is Nothing Then
            DataGridView1.Rows.RemoveAt(e.RowIndex)
        End If
    End Sub

End Class
