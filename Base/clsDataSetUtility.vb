Public Class clsDataSetUtility

    ''' <summary>
    ''' A table with one column per grid column, named as the column's Name, and one row per grid row.
    ''' </summary>
    Public Shared Function DgvToDt(ByVal dgv As DataGridView) As DataTable
        Dim dt As New DataTable
        For Each oColumn As DataGridViewColumn In dgv.Columns
            dt.Columns.Add(oColumn.Name, GetType(String))
        Next
        For Each oRow As DataGridViewRow In dgv.Rows
            If Not oRow.IsNewRow Then
                Dim dr As DataRow = dt.NewRow
                For Each oColumn As DataGridViewColumn In dgv.Columns
                    dr(oColumn.Name) = oRow.Cells(oColumn.Index).Value
                Next
                dt.Rows.Add(dr)
            End If
        Next
        Return dt
    End Function

End Class
