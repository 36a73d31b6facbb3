Public Class clsError

    ''' <summary>
    ''' Formats the exception for the user, shows it, and saves a text file with the error details
    ''' and the PC's state; returns the text shown.
    ''' </summary>
    Public Shared Function FormatErrorText(ByVal ex As Exception, ByVal sExtra As String) As String
        Dim sText As String = "An error occurred: " & ex.Message
        If sExtra <> "" Then sText &= vbCrLf & sExtra

        Dim sReport As String = sText & vbCrLf & vbCrLf & ex.ToString & vbCrLf & vbCrLf & _
            "Date: " & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbCrLf & _
            "Computer: " & Environment.MachineName & vbCrLf & _
            "User: " & Environment.UserName & vbCrLf & _
            "Operating system: " & Environment.OSVersion.ToString & vbCrLf & _
            "Runtime: " & Environment.Version.ToString & vbCrLf & _
            "Working set: " & Environment.WorkingSet & " bytes" & vbCrLf
        Dim sFile As String = clsUtil.GetUserDataFile("Error_" & Now.ToString("yyyyMMdd_HHmmss_fff") & ".txt")
        System.IO.File.WriteAllText(sFile, sReport)

        MsgBox(sText & vbCrLf & vbCrLf & "The details were saved in " & sFile, MsgBoxStyle.Exclamation)
        Return sText
    End Function

End Class
