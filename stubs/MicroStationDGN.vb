' STAND-IN for MicroStation (a CAD system), which can't be had here. It is not MicroStation: it holds
' only the members of MicroStation's COM object model (ProgId "MicroStationDGN.Application") that the
' program calls, and plainly:
' - All its instances share one state, as one running MicroStation: the open design file and its
'   active model. The design file named by MICROSTATION_STANDIN_DGN is active from the start.
' - A design file's models are read from the file: each line "<type> <name>", with <type> the number
'   of an MsdModelType (0 design, 1 sheet, 3 drawing), is one model; a file with no such line (an
'   empty or a real design file) has one design model, "Default".
' - Each keyin sent is appended, with the active file and model, to the file named by
'   MICROSTATION_STANDIN_LOG, one line "<file><TAB><model><TAB><keyin>" each.
Imports System.IO

Namespace MicroStationDGN

    Public Enum MsdModelType
        msdModelTypeNormal = 0
        msdModelTypeSheet = 1
    End Enum

    <System.Runtime.InteropServices.ProgId("MicroStationDGN.Application")>
    Public Class Application

        Private Shared s_oActiveDesignFile As DesignFile
        Private Shared s_sStartFile As String

        Public Property Visible As Boolean

        Public ReadOnly Property HasActiveDesignFile As Boolean
            Get
                Return ActiveDesignFile IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property ActiveDesignFile As DesignFile
            Get
                FollowStartFile()
                Return s_oActiveDesignFile
            End Get
        End Property

        ' A new start file stands for MicroStation started again with that file.
        Private Shared Sub FollowStartFile()
            Dim sStartFile As String = Environment.GetEnvironmentVariable("MICROSTATION_STANDIN_DGN")
            If sStartFile <> s_sStartFile Then
                s_sStartFile = sStartFile
                s_oActiveDesignFile = If(File.Exists(sStartFile), New DesignFile(sStartFile), Nothing)
            End If
        End Sub

        Public ReadOnly Property ActiveModelReference As ModelReference
            Get
                Return ActiveDesignFile.ActiveModel
            End Get
        End Property

        Public ReadOnly Property CadInputQueue As CadInputQueue
            Get
                Return New CadInputQueue(Me)
            End Get
        End Property

        ''' <summary>
        ''' Opens the design file and makes it the active one; a missing file fails.
        ''' </summary>
        Public Function OpenDesignFile(ByVal DesignFileName As String, ByVal [ReadOnly] As Boolean) As DesignFile
            If Not File.Exists(DesignFileName) Then Throw New FileNotFoundException("The design file was not found.", DesignFileName)
            FollowStartFile()
            s_oActiveDesignFile = New DesignFile(DesignFileName)
            Return s_oActiveDesignFile
        End Function
    End Class

    Public Class DesignFile
        Public ReadOnly Property FullName As String
        Public ReadOnly Property Models As New List(Of ModelReference)
        Friend ActiveModel As ModelReference

        Friend Sub New(ByVal sFileName As String)
            FullName = Path.GetFullPath(sFileName)
            For Each sLine As String In File.ReadAllLines(sFileName)
                Dim asParts() As String = sLine.Trim.Split(New Char() {" "c}, 2)
                Dim iType As Integer
                If asParts.Length = 2 AndAlso Integer.TryParse(asParts(0), iType) Then Models.Add(New ModelReference(Me, asParts(1).Trim, CType(iType, MsdModelType)))
            Next
            If Models.Count = 0 Then Models.Add(New ModelReference(Me, "Default", MsdModelType.msdModelTypeNormal))
            ActiveModel = Models(0)
        End Sub
    End Class

    Public Class ModelReference
        Private ReadOnly m_oDesignFile As DesignFile
        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As MsdModelType

        Friend Sub New(ByVal oDesignFile As DesignFile, ByVal sName As String, ByVal eType As MsdModelType)
            m_oDesignFile = oDesignFile
            Name = sName
            Type = eType
        End Sub

        Public Sub Activate()
            m_oDesignFile.ActiveModel = Me
        End Sub
    End Class

    Public Class CadInputQueue
        Private ReadOnly m_oApplication As Application

        Friend Sub New(ByVal oApplication As Application)
            m_oApplication = oApplication
        End Sub

        Public Sub SendKeyin(ByVal Keyin As String)
            Dim sLog As String = Environment.GetEnvironmentVariable("MICROSTATION_STANDIN_LOG")
            If String.IsNullOrEmpty(sLog) Then Exit Sub
            Dim oFile As DesignFile = m_oApplication.ActiveDesignFile
            File.AppendAllText(sLog, If(oFile Is Nothing, "", oFile.FullName & vbTab & oFile.ActiveModel.Name) & vbTab & Keyin & Environment.NewLine)
        End Sub
    End Class

End Namespace
