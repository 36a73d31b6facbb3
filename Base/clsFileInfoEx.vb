''' <summary>
''' Holds a System.IO.FileInfo, created once from the given file name and exposed read-only.
''' </summary>
Public Class clsFileInfoEx

    Public ReadOnly FileInfo As System.IO.FileInfo

    Public Sub New(ByVal sFileName As String)
        FileInfo = New System.IO.FileInfo(sFileName)
    End Sub

End Class
