Public Class clsUtil

    ''' <summary>
    ''' The path ending in one separator: sSeparator, or the system's when it is "". A path that
    ''' already ends in "\" or "/" is kept as it is.
    ''' </summary>
    Public Shared Function Path_FixTrailingSeparator(ByVal sPath As String, ByVal sSeparator As String) As String
        If sSeparator = "" Then sSeparator = System.IO.Path.DirectorySeparatorChar
        If sPath.EndsWith("\") Or sPath.EndsWith("/") Then Return sPath
        Return sPath & sSeparator
    End Function

    ''' <summary>
    ''' The folder of the running program.
    ''' </summary>
    Public Shared Function GetApplicationDirectoryPath() As String
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    ''' <summary>
    ''' The program's own folder for the user's data (log, settings, error reports), created when
    ''' missing.
    ''' </summary>
    Friend Shared Function GetUserDataFile(ByVal sFileName As String) As String
        Return System.IO.Path.Combine(Application.UserAppDataPath, sFileName)
    End Function

End Class
