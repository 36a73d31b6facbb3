Imports System.IO

''' <summary>
''' The trial and the registration. The trial runs 30 days from the first run; its first-run date and
''' its count of Start Batch clicks are kept per user in the program's folder of the user's
''' application data, beside the registration key that tfr stores.
''' </summary>
Module t

    Private Const TRIAL_DAYS As Integer = 30

    ''' <summary>
    ''' The trial's days left.
    ''' </summary>
    Public lZileramase As Long

    Friend Function DataFile(ByVal sFileName As String) As String
        Dim sFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Batch_DGN")
        Directory.CreateDirectory(sFolder)
        Return Path.Combine(sFolder, sFileName)
    End Function

    ''' <summary>
    ''' True when a key stored for this PC passes the check that tfr applies.
    ''' </summary>
    Public Function ein() As Boolean
        Dim sKeyFile As String = DataFile("Registration.key")
        Return File.Exists(sKeyFile) AndAlso tfr.KeyFitsThisPC(File.ReadAllText(sKeyFile))
    End Function

    ''' <summary>
    ''' Starts the trial, storing its first-run date when none is stored, and returns how many days
    ''' it is past its end (0 while it runs).
    ''' </summary>
    Public Function preatirziu() As Long
        If Not File.Exists(DataFile("Trial.txt")) Then WriteTrial(Today, 0)
        ReadTrial(0)
        Return Math.Max(0, -lZileramase)
    End Function

    ''' <summary>
    ''' Counts one more Start Batch click and brings lZileramase up to date.
    ''' </summary>
    Public Sub InregClickuri()
        ReadTrial(1)
    End Sub

    ''' <summary>
    ''' Reads the trial file (line 1 the first-run date, line 2 the clicks), adds iClicks to its
    ''' count and sets the days left.
    ''' </summary>
    Private Sub ReadTrial(ByVal iClicks As Integer)
        Dim asLines() As String = File.ReadAllLines(DataFile("Trial.txt"))
        Dim dFirstRun As Date = Date.ParseExact(asLines(0), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        If iClicks > 0 Then WriteTrial(dFirstRun, CLng(asLines(1)) + iClicks)
        lZileramase = TRIAL_DAYS - DateDiff(DateInterval.Day, dFirstRun, Today)
    End Sub

    Private Sub WriteTrial(ByVal dFirstRun As Date, ByVal lClicks As Long)
        File.WriteAllLines(DataFile("Trial.txt"), New String() {dFirstRun.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture), lClicks.ToString})
    End Sub

End Module
