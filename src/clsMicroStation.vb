''' <summary>
''' The program's wrapper of MicroStation's COM object model.
''' </summary>
Public Class clsMicroStation

    Private Const MICROSTATION_PROGID As String = "MicroStationDGN.Application"

    Protected m_oMicroStation As MicroStationDGN.Application
    Protected m_oDesignFile As MicroStationDGN.DesignFile

    ''' <summary>
    ''' Connects to the running MicroStation, else starts one and opens sDesignFile when one is named;
    ''' False when it can't connect or open the file.
    ''' </summary>
    Public Function StartOrAttach(ByVal sDesignFile As String) As Boolean
        Try
            If m_oMicroStation Is Nothing Then
                Try
                    m_oMicroStation = GetObject(, MICROSTATION_PROGID)
                Catch
                    m_oMicroStation = CreateObject(MICROSTATION_PROGID)
                    If sDesignFile <> "" Then OpenDesignFile(sDesignFile, False)
                End Try
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Sub OpenDesignFile(ByVal sFileName As String, ByVal bReadOnly As Boolean)
        m_oDesignFile = m_oMicroStation.OpenDesignFile(sFileName, bReadOnly)
    End Sub

    Public Sub SendCommand(ByVal sKeyin As String)
        m_oMicroStation.CadInputQueue.SendKeyin(sKeyin)
    End Sub

    ''' <summary>
    ''' The name of the open file's active model, in the first column.
    ''' </summary>
    Public Function GetActiveModel() As DataTable
        Dim dt As DataTable = NewModelTable()
        dt.Rows.Add(m_oMicroStation.ActiveModelReference.Name)
        Return dt
    End Function

    ''' <summary>
    ''' The names (first column) of the open file's models of type eType, or of all its models when
    ''' bAll.
    ''' </summary>
    Public Function EnumerateModels(ByVal eType As MicroStationDGN.MsdModelType, ByVal bAll As Boolean) As DataTable
        Dim dt As DataTable = NewModelTable()
        For Each oModel As MicroStationDGN.ModelReference In m_oMicroStation.ActiveDesignFile.Models
            If bAll OrElse oModel.Type = eType Then dt.Rows.Add(oModel.Name)
        Next
        Return dt
    End Function

    Public Sub ActivateModel(ByVal sModelName As String)
        For Each oModel As MicroStationDGN.ModelReference In m_oMicroStation.ActiveDesignFile.Models
            If oModel.Name = sModelName Then oModel.Activate()
        Next
    End Sub

    ''' <summary>
    ''' Takes MicroStation's active design file; False when none is open.
    ''' </summary>
    Public Function SetActiveDoc() As Boolean
        If Not m_oMicroStation.HasActiveDesignFile Then Return False
        m_oDesignFile = m_oMicroStation.ActiveDesignFile
        Return True
    End Function

    ''' <summary>
    ''' How many processes of that name run.
    ''' </summary>
    Public Function IsProcessRunning(ByVal sProcessName As String) As Integer
        Return Process.GetProcessesByName(sProcessName).Length
    End Function

    Private Function NewModelTable() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Model Name", GetType(String))
        Return dt
    End Function

End Class
