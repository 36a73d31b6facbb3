''' <summary>
''' Spool file helpers for printing.
''' </summary>
Public Class clsPrint

    ''' <summary>
    ''' Deletes the files in sPath whose names fit sPattern.
    ''' </summary>
    Public Shared Sub DeleteSplicedFiles(ByVal sPath As String, ByVal sPattern As String)
        For Each sFile As String In System.IO.Directory.GetFiles(sPath, sPattern)
            System.IO.File.Delete(sFile)
        Next
    End Sub

    ''' <summary>
    ''' Creates a new empty spliced plot file (.plt) in sPath whose name is sPattern with its "*" made
    ''' unique, and returns that name without the folder.
    ''' </summary>
    Public Shared Function CreateUniqueFile(ByVal sPath As String, ByVal sPattern As String) As String
        Dim sName As String = sPattern.Replace("*", Guid.NewGuid.ToString("N")) & ".plt"
        System.IO.File.Create(clsUtil.Path_FixTrailingSeparator(sPath, "") & sName).Close()
        Return sName
    End Function

    ''' <summary>
    ''' Sends the file's bytes unchanged (raw) to the printer, iCopies times, through CUPS's lp.
    ''' </summary>
    Public Shared Sub SendFileToPrinter(ByVal sPrinterName As String, ByVal sFileName As String, ByVal iCopies As Integer)
        Dim oLp As Process = Process.Start("lp", "-d """ & sPrinterName & """ -n " & iCopies & " -o raw """ & sFileName & """")
        oLp.WaitForExit()
        If oLp.ExitCode <> 0 Then Throw New Exception("The file could not be sent to the printer " & sPrinterName & ".")
    End Sub

End Class
