''' <summary>
''' Reads workbooks of a running Excel through its COM object model, late bound.
''' </summary>
Public Class clsExcel

    Public Enum _eRetVal
        FAILED = 0
        SUCCEEDED = 1
    End Enum

    Private m_oExcel As Object
    Private m_oWorkbook As Object
    Private m_oSheet As Object

    ''' <summary>
    ''' Attaches to the running Excel and, where none can be attached, starts one.
    ''' </summary>
    Public Function ConnectToExcel(ByVal bAttachToRunning As Boolean, ByVal bStartIfNotRunning As Boolean, ByVal bVisible As Boolean, ByVal bUserControl As Boolean) As _eRetVal
        m_oExcel = Nothing
        If bAttachToRunning Then
            Try
                m_oExcel = GetObject(, "Excel.Application")
            Catch
            End Try
        End If
        Try
            If m_oExcel Is Nothing And bStartIfNotRunning Then m_oExcel = CreateObject("Excel.Application")
            If m_oExcel Is Nothing Then Return _eRetVal.FAILED
            If bVisible Then m_oExcel.Visible = True
            ' Under the user's control, Excel stays open when this program lets go of it.
            If bUserControl Then m_oExcel.UserControl = True
            Return _eRetVal.SUCCEEDED
        Catch
            Return _eRetVal.FAILED
        End Try
    End Function

    ''' <summary>
    ''' The open workbooks, from index 0.
    ''' </summary>
    Public Function GetAllWorkbooks() As Object()
        Dim aWorkbooks(m_oExcel.Workbooks.Count - 1) As Object
        For i As Integer = 1 To m_oExcel.Workbooks.Count
            aWorkbooks(i - 1) = m_oExcel.Workbooks(i)
        Next
        Return aWorkbooks
    End Function

    ''' <summary>
    ''' Keeps the open workbook of that name and its active sheet; False when it isn't open.
    ''' </summary>
    Public Function GetWorkbookAndActiveSheet(ByVal sWorkbookName As String) As Boolean
        For Each oWorkbook As Object In GetAllWorkbooks()
            If String.Compare(oWorkbook.Name, sWorkbookName, True) = 0 Then
                m_oWorkbook = oWorkbook
                m_oSheet = oWorkbook.ActiveSheet
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Selects the sheet named sSheetName or, when that is "", the sheet of that number; False when
    ''' there is none.
    ''' </summary>
    Public Function GetSheet(ByVal iSheetNumber As Short, ByVal sSheetName As String) As Boolean
        For i As Integer = 1 To m_oWorkbook.Worksheets.Count
            Dim oSheet As Object = m_oWorkbook.Worksheets(i)
            If IIf(sSheetName = "", i = iSheetNumber, String.Compare(oSheet.Name, sSheetName, True) = 0) Then
                m_oSheet = oSheet
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reads column sColumn (a letter such as "A") of the selected sheet, from iStartRow down to the
    ''' first empty cell, into a new one-column table; at most iMaxRows cells, 0 for no limit.
    ''' </summary>
    Public Sub ReadColumn(ByVal sColumn As String, ByRef dt As DataTable, ByVal iStartRow As Short, ByVal iMaxRows As Integer)
        dt = New DataTable
        dt.Columns.Add(sColumn, GetType(String))
        Dim iRow As Integer = iStartRow
        Do While iMaxRows = 0 Or iRow - iStartRow < iMaxRows
            Dim oValue As Object = m_oSheet.Range(sColumn & iRow).Value
            If oValue Is Nothing OrElse oValue.ToString = "" Then Exit Do
            dt.Rows.Add(oValue.ToString)
            iRow += 1
        Loop
    End Sub

End Class
