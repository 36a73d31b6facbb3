' STAND-IN for Excel, which can't be had here. It is not Excel: it holds only the members of Excel's
' COM object model (ProgId "Excel.Application") that the program calls, and plainly:
' - All its instances share one state, as one running Excel. The open workbooks are the CSV files
'   named by EXCEL_STANDIN_WORKBOOKS (paths joined by the system's path separator, ":" here), one
'   sheet each, named Sheet1; a workbook's Name is its file's name and its Path the file's folder.
' - A workbook that the program adds is written out as <Name>.csv, into the folder named by
'   EXCEL_STANDIN_OUTPUT, when Excel is shown (Visible set to True).
' Cells hold text; a CSV line is split at every comma (no quoting).
Imports System.IO

Namespace Excel

    <System.Runtime.InteropServices.ProgId("Excel.Application")>
    Public Class Application

        Private Shared s_oWorkbooks As New Workbooks
        Private Shared s_sOpenFiles As String

        Public Property UserControl As Boolean

        ''' <summary>
        ''' The open workbooks; a new EXCEL_STANDIN_WORKBOOKS stands for Excel started again with them.
        ''' </summary>
        Public ReadOnly Property Workbooks As Workbooks
            Get
                Dim sOpenFiles As String = Environment.GetEnvironmentVariable("EXCEL_STANDIN_WORKBOOKS")
                If sOpenFiles <> s_sOpenFiles Then
                    s_sOpenFiles = sOpenFiles
                    s_oWorkbooks = New Workbooks
                    For Each sFile As String In If(sOpenFiles, "").Split(New Char() {Path.PathSeparator}, StringSplitOptions.RemoveEmptyEntries)
                        s_oWorkbooks.Open(sFile)
                    Next
                End If
                Return s_oWorkbooks
            End Get
        End Property

        Public WriteOnly Property Visible As Boolean
            Set(ByVal value As Boolean)
                If Not value Then Exit Property
                For Each oWorkbook As Workbook In Workbooks.m_oList
                    If oWorkbook.Added Then oWorkbook.WriteCsv(Environment.GetEnvironmentVariable("EXCEL_STANDIN_OUTPUT"))
                Next
            End Set
        End Property
    End Class

    Public Class Workbooks
        Friend ReadOnly m_oList As New List(Of Workbook)

        Public ReadOnly Property Count As Integer
            Get
                Return m_oList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Workbook
            Get
                Return m_oList(Index - 1)
            End Get
        End Property

        Public Function Add() As Workbook
            Dim oWorkbook As New Workbook("Book" & (m_oList.Count + 1), "", True)
            m_oList.Add(oWorkbook)
            Return oWorkbook
        End Function

        Friend Sub Open(ByVal sFile As String)
            Dim oWorkbook As New Workbook(Path.GetFileName(sFile), Path.GetDirectoryName(Path.GetFullPath(sFile)), False)
            Dim asLines() As String = File.ReadAllLines(sFile)
            For iRow As Integer = 0 To asLines.Length - 1
                Dim asCells() As String = asLines(iRow).Split(","c)
                For iColumn As Integer = 0 To asCells.Length - 1
                    oWorkbook.ActiveSheet.Cells(iRow + 1, iColumn + 1).Value = asCells(iColumn)
                Next
            Next
            m_oList.Add(oWorkbook)
        End Sub
    End Class

    Public Class Workbook
        Public ReadOnly Property Name As String
        Public ReadOnly Property Path As String
        Public ReadOnly Property Worksheets As New Sheets
        Friend ReadOnly Added As Boolean

        Friend Sub New(ByVal sName As String, ByVal sPath As String, ByVal bAdded As Boolean)
            Name = sName
            Path = sPath
            Added = bAdded
            Worksheets.m_oList.Add(New Worksheet("Sheet1"))
        End Sub

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return Worksheets(1)
            End Get
        End Property

        Friend Sub WriteCsv(ByVal sFolder As String)
            Dim oCells As Dictionary(Of Point, String) = ActiveSheet.m_oCells
            Dim iRows As Integer = 0, iColumns As Integer = 0
            For Each oCell As Point In oCells.Keys
                iRows = Math.Max(iRows, oCell.Y)
                iColumns = Math.Max(iColumns, oCell.X)
            Next
            Dim oLines As New List(Of String)
            For iRow As Integer = 1 To iRows
                Dim asCells(iColumns - 1) As String
                For iColumn As Integer = 1 To iColumns
                    oCells.TryGetValue(New Point(iColumn, iRow), asCells(iColumn - 1))
                Next
                oLines.Add(String.Join(",", asCells))
            Next
            File.WriteAllLines(System.IO.Path.Combine(sFolder, Name & ".csv"), oLines)
        End Sub
    End Class

    Public Class Sheets
        Friend ReadOnly m_oList As New List(Of Worksheet)

        Public ReadOnly Property Count As Integer
            Get
                Return m_oList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Worksheet
            Get
                Return m_oList(Index - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Public ReadOnly Property Name As String
        Friend ReadOnly m_oCells As New Dictionary(Of Point, String)

        Friend Sub New(ByVal sName As String)
            Name = sName
        End Sub

        Public Function Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Return New Range(Me, New Point(ColumnIndex, RowIndex))
        End Function

        ''' <summary>
        ''' One cell, by its address in letters and a row number, such as "A1" or "AB12".
        ''' </summary>
        Public Function Range(ByVal Cell1 As String) As Range
            Dim iColumn As Integer = 0, iPos As Integer = 0
            Do While iPos < Cell1.Length AndAlso Char.IsLetter(Cell1(iPos))
                iColumn = iColumn * 26 + (AscW(Char.ToUpper(Cell1(iPos))) - AscW("A"c) + 1)
                iPos += 1
            Loop
            Return New Range(Me, New Point(iColumn, CInt(Cell1.Substring(iPos))))
        End Function
    End Class

    Public Class Range
        Private ReadOnly m_oSheet As Worksheet
        Private ReadOnly m_oCell As Point

        Friend Sub New(ByVal oSheet As Worksheet, ByVal oCell As Point)
            m_oSheet = oSheet
            m_oCell = oCell
        End Sub

        Public Property Value As Object
            Get
                Dim sValue As String = Nothing
                m_oSheet.m_oCells.TryGetValue(m_oCell, sValue)
                Return sValue
            End Get
            Set(ByVal value As Object)
                m_oSheet.m_oCells(m_oCell) = If(value Is Nothing, "", value.ToString)
            End Set
        End Property
    End Class

End Namespace
