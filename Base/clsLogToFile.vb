Public Class clsLogToFile

    Public Enum Title
        ProgramStart
        CLOSED_PROGRAM
    End Enum

    ''' <summary>
    ''' Appends a dated line to the program's log file in the user's application-data folder.
    ''' </summary>
    Public Shared Sub WriteToErrorLog(ByVal eTitle As Title, ByVal sMessage As String, ByVal sDetails As String)
        System.IO.File.AppendAllText(clsUtil.GetUserDataFile("Log.txt"), _
            Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & eTitle.ToString & vbTab & sMessage & vbTab & sDetails & Environment.NewLine)
    End Sub

End Class
