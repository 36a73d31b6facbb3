Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs Form1 as a user would, on the test's thread: each test gets its own per-user folders, and the
''' dialogs the program opens (its messages, the registration dialog, the folder and file browsers)
''' are answered from a timer, their texts kept in Messages.
''' </summary>
Public Class Harness
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Answers a dialog the program opened; returns False to leave it to the default (Cancel).
    ''' </summary>
    Public OnDialog As Func(Of Form, Boolean)
    ''' <summary>
    ''' Called on every tick of the timer, also while a batch runs (its DoEvents let the timer in).
    ''' </summary>
    Public OnTick As Action
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "BatchDGN.Tests", Guid.NewGuid.ToString("N"))
    Public ReadOnly Form As Form1
    Private WithEvents m_oTimer As New Timer With {.Interval = 50}
    Private m_oUstation As Process
    Private ReadOnly m_oAnswering As New HashSet(Of Form)

    Public Sub New(Optional ByVal bOpenForm As Boolean = True, Optional ByVal sUserFolder As String = Nothing)
        Directory.CreateDirectory(Folder)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", If(sUserFolder, Path.Combine(Folder, "user")))
        Environment.SetEnvironmentVariable("MICROSTATION_STANDIN_LOG", Path.Combine(Folder, "keyins.log"))
        Environment.SetEnvironmentVariable("MICROSTATION_STANDIN_DGN", Nothing)
        Environment.SetEnvironmentVariable("EXCEL_STANDIN_WORKBOOKS", Nothing)
        Environment.SetEnvironmentVariable("EXCEL_STANDIN_OUTPUT", Folder)
        m_oTimer.Start()
        If bOpenForm Then
            Form = New Form1
            Show(Form)
        End If
    End Sub

    ''' <summary>
    ''' Shows the form as the program does.
    ''' </summary>
    Public Shared Sub Show(ByVal f As Form1)
        f.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Writes a file under the test's folder and returns its full name.
    ''' </summary>
    Public Function WriteFile(ByVal sName As String, Optional ByVal sText As String = "") As String
        Dim sFile As String = Path.Combine(Folder, sName)
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        File.WriteAllText(sFile, sText)
        Return sFile
    End Function

    ''' <summary>
    ''' The keyins the MicroStation stand-in was sent: "file TAB model TAB keyin" each.
    ''' </summary>
    Public Function Keyins() As String()
        Dim sLog As String = Path.Combine(Folder, "keyins.log")
        Return If(File.Exists(sLog), File.ReadAllLines(sLog), New String() {})
    End Function

    ''' <summary>
    ''' Starts a process named ustation, as MicroStation's.
    ''' </summary>
    Public Sub StartUstation()
        Dim sExe As String = Path.Combine(Folder, "ustation")
        File.Copy("/bin/sleep", sExe)
        Process.Start("chmod", "+x """ & sExe & """").WaitForExit()
        m_oUstation = Process.Start(sExe, "600")
    End Sub

    ''' <summary>
    ''' The status column of the Batch Results grid, one cell a row.
    ''' </summary>
    Public Function Statuses() As String()
        Dim dgv As DataGridView = Form.UserDGV1_BatchResults.DataGridView1
        Return (From oRow As DataGridViewRow In dgv.Rows Select CStr(oRow.Cells("Status").Value)).ToArray
    End Function

    ''' <summary>
    ''' Calls a non-public method of an object, as the event it handles would.
    ''' </summary>
    Public Shared Function CallPrivate(ByVal o As Object, ByVal sMethod As String, ByVal ParamArray aArgs() As Object) As Object
        Return o.GetType.GetMethod(sMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, aArgs)
    End Function

    Public Shared Function GetPrivate(ByVal o As Object, ByVal sField As String) As Object
        Dim t As Type = o.GetType
        Do Until t Is Nothing
            Dim oField As FieldInfo = t.GetField(sField, BindingFlags.NonPublic Or BindingFlags.Instance)
            If oField IsNot Nothing Then Return oField.GetValue(o)
            t = t.BaseType
        Loop
        Return Nothing
    End Function

    Private Sub m_oTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_oTimer.Tick
        For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToArray
            ' A dialog being answered can open another (a message), which a nested tick answers.
            If TypeOf oForm Is Form1 OrElse Not oForm.Visible OrElse TypeOf oForm Is frmSplashScreen OrElse m_oAnswering.Contains(oForm) Then Continue For
            Messages.Add(If(TryCast(GetPrivate(oForm, "msgbox_text"), String), oForm.Text))
            m_oAnswering.Add(oForm)
            If OnDialog Is Nothing OrElse Not OnDialog(oForm) Then oForm.DialogResult = DialogResult.Cancel
            m_oAnswering.Remove(oForm)
        Next
        If OnTick IsNot Nothing Then OnTick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then
            Form.Close()
            Form.Dispose()
        End If
        m_oTimer.Stop()
        If m_oUstation IsNot Nothing Then
            m_oUstation.Kill()
            m_oUstation.WaitForExit()
        End If
    End Sub

End Class
