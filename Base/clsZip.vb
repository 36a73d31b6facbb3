Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Writes zip archives.
''' </summary>
Public Class clsZip

    Public Event DoneWithFile(ByVal iFileCount As Integer, ByVal strFileName As String)

    ''' <summary>
    ''' Writes sZipFileName holding each file under its own name, replacing an archive of that name;
    ''' False when the archive can't be written.
    ''' </summary>
    Public Function DoZip(ByVal asFiles() As String, ByVal sZipFileName As String) As Boolean
        Try
            Using oArchive As New ZipArchive(New FileStream(sZipFileName, FileMode.Create), ZipArchiveMode.Create)
                For i As Integer = 0 To asFiles.Length - 1
                    Using oSource As FileStream = File.OpenRead(asFiles(i)), oEntry As Stream = oArchive.CreateEntry(Path.GetFileName(asFiles(i))).Open()
                        oSource.CopyTo(oEntry)
                    End Using
                    RaiseEvent DoneWithFile(i + 1, asFiles(i))
                Next
            End Using
            Return True
        Catch ex As Exception When TypeOf ex Is IOException Or TypeOf ex Is UnauthorizedAccessException
            ' A half-written archive is not left behind.
            If File.Exists(sZipFileName) Then File.Delete(sZipFileName)
            Return False
        End Try
    End Function

End Class
