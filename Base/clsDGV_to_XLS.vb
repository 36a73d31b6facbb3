''' <summary>
''' Exports a grid to Excel through its COM object model, late bound.
''' </summary>
Public Class clsDGV_to_XLS

    ''' <summary>
    ''' Puts the grid's column headers and rows into a new workbook of oExcel (Nothing starts an
    ''' Excel) and shows Excel.
    ''' </summary>
    Public Sub WriteDataGridViewToXLS_COM(ByVal dgv As DataGridView, ByVal oExcel As Object)
        If oExcel Is Nothing Then oExcel = CreateObject("Excel.Application")
        Dim oSheet As Object = oExcel.Workbooks.Add().ActiveSheet
        For iColumn As Integer = 0 To dgv.Columns.Count - 1
            oSheet.Cells(1, iColumn + 1).Value = dgv.Columns(iColumn).HeaderText
            For iRow As Integer = 0 To dgv.Rows.Count - 1
                oSheet.Cells(iRow + 2, iColumn + 1).Value = dgv.Rows(iRow).Cells(iColumn).Value
            Next
        Next
        oExcel.Visible = True
    End Sub

End Class
