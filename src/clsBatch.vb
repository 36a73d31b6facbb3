''' <summary>
''' Drives MicroStation through a batch of design files listed in dtFiles, either printing them,
''' exporting them to other formats, or zipping them, while writing each row's progress into a
''' Status column and a finish time into a Date column that a bound grid shows. Callers fill dtFiles
''' and the option properties, then call one Start method. Each one adds the Status and Date columns
''' when absent, resets every row to "Pending.", connects through the inherited StartOrAttach, binds
''' the grid, and walks the rows. The owning form is shared state: its exit button text is polled
''' between rows as a stop signal, and DoEvents calls let the grid repaint and that button respond
''' during the run. Print and convert open each listed file unless the "Active Document" tab is
''' selected, in which case every row works on the document already open.
''' </summary>
Public Class clsBatch
    Inherits clsMicroStation

#Region "Declarations"
    'Instances of other classes
    Private m_oForm1 As Form1
    Private WithEvents m_cZip As New Base.clsZip
#End Region

#Region "Constructors and Destructors"
    ''' <summary>
    ''' The form is kept so the batch loops can read its exit button text between rows.
    ''' </summary>
    Public Sub New(ByVal oForm1 As Form1)
        Me.m_oForm1 = oForm1
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Must be set before any Start method runs; it needs a "Path and File Name" column, and the
    ''' Start methods add Status and Date columns to this same table in place.
    ''' </summary>
    Public Property dtFiles() As DataTable
        Get
            Return m_dtFiles
        End Get
        Set(ByVal value As DataTable)
            m_dtFiles = value
        End Set
    End Property
    Private m_dtFiles As DataTable

    Public Property sPrinterName() As String
        Get
            Return m_sPrinterName
        End Get
        Set(ByVal value As String)
            m_sPrinterName = value
        End Set
    End Property
    Private m_sPrinterName As String

    Public Property sPaperName() As String
        Get
            Return m_sPaperName
        End Get
        Set(ByVal value As String)
            m_sPaperName = value
        End Set
    End Property
    Private m_sPaperName As String

    ''' <summary>
    ''' StartBatchPrint scans this collection for the checked radio button whose name picks which
    ''' models print; only controls whose exact type is RadioButton count, so subclasses are
    ''' ignored.
    ''' </summary>
    Public m_cntrPrintModelOptions As Control.ControlCollection

    ''' <summary>
    ''' The four format flags are independent; each one that is true adds its own export key-in per
    ''' file in StartBatchConvert.
    ''' </summary>
    Public Property bSaveToDWG() As Boolean
        Get
            Return m_bSaveToDWG
        End Get
        Set(ByVal value As Boolean)
            m_bSaveToDWG = value
        End Set
    End Property
    Private m_bSaveToDWG As Boolean

    Public Property bSaveToDXF() As Boolean
        Get
            Return m_bSaveToDXF
        End Get
        Set(ByVal value As Boolean)
            m_bSaveToDXF = value
        End Set
    End Property
    Private m_bSaveToDXF As Boolean

    Public Property bSaveToV7() As Boolean
        Get
            Return m_bSaveToV7
        End Get
        Set(ByVal value As Boolean)
            m_bSaveToV7 = value
        End Set
    End Property
    Private m_bSaveToV7 As Boolean

    Public Property bSaveToV8() As Boolean
        Get
            Return m_bSaveToV8
        End Get
        Set(ByVal value As Boolean)
            m_bSaveToV8 = value
        End Set
    End Property
    Private m_bSaveToV8 As Boolean

    ''' <summary>
    ''' When true, converted files are written beside their source; otherwise they go to
    ''' sConvertedFileLocation, which is joined without adding a separator and so must already end
    ''' with one.
    ''' </summary>
    Public Property bUseInitialFileLocationConvertion() As Boolean
        Get
            Return m_bUseInitialFileLocationConvertion
        End Get
        Set(ByVal value As Boolean)
            m_bUseInitialFileLocationConvertion = value
        End Set
    End Property
    Private m_bUseInitialFileLocationConvertion As Boolean

    Public Property sConvertedFileLocation() As String
        Get
            Return m_sConvertedFileLocation
        End Get
        Set(ByVal value As String)
            m_sConvertedFileLocation = value
        End Set
    End Property
    Private m_sConvertedFileLocation As String

    ''' <summary>
    ''' In combined zip mode this is the archive's base name without extension; in individual mode
    ''' with a chosen location, StartBatchZip overwrites it with each row's zip name, so afterwards
    ''' it holds the last row's name.
    ''' </summary>
    Public Property sZipFileName() As String
        Get
            Return m_sZipFileName
        End Get
        Set(ByVal value As String)
            m_sZipFileName = value
        End Set
    End Property
    Private m_sZipFileName As String

    Public Property bZipFilesIndividually() As Boolean
        Get
            Return m_bZipFilesIndividually
        End Get
        Set(ByVal value As Boolean)
            m_bZipFilesIndividually = value
        End Set
    End Property
    Private m_bZipFilesIndividually As Boolean

    Public Property bUseInitialFileLocationZip() As Boolean
        Get
            Return m_bUseInitialFileLocationZip
        End Get
        Set(ByVal value As Boolean)
            m_bUseInitialFileLocationZip = value
        End Set
    End Property
    Private m_bUseInitialFileLocationZip As Boolean

    ''' <summary>
    ''' Joined directly in front of the archive name, so it must end with a path separator.
    ''' </summary>
    Public Property sZipFileLocation() As String
        Get
            Return m_sZipFileLocation
        End Get
        Set(ByVal value As String)
            m_sZipFileLocation = value
        End Set
    End Property
    Private m_sZipFileLocation As String
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Returns False only when MicroStation cannot be reached; per-row problems show in Status
    ''' instead, and True is returned even when the user stops early.
    ''' </summary>
    Public Function StartBatchPrint( _
    ByRef dgv As DataGridView, _
    ByRef TabFileSelection As TabControl _
    ) As Boolean
        'Add columns for file status and date if needed
        If Not dtFiles.Columns.Contains("Status") Then _
            dtFiles.Columns.Add("Status", GetType(System.String))

        'Add status default info.
        For Each Row As DataRow In dtFiles.Rows
            Row("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") Then _
            dtFiles.Columns.Add("Date", GetType(System.DateTime))

        'Start MicroStation
        System.Windows.Forms.Application.DoEvents()

        'its better to use the MicroStation object model instead of MSCMD
        'Start with an empty file in the application folder to avoid the seedfile dialog
        'MicroStation starts as behind the scenes and one has to wait until its started
        'before executing any commands and masks. This then show the MicroStation window
        If Not StartOrAttach(Base.clsUtil.Path_FixTrailingSeparator(Base.clsUtil.GetApplicationDirectoryPath, "") & "empty.dgn") Then
            If Not StartOrAttach("") Then
                MsgBox("Cannot connect to MicroStation!")
                Return False
            End If
        End If

        'make sure user can see regardless of the type of monitor detected at run time
        SetUserDGV1_BatchResults(dgv)

        For Each Row As DataRow In dtFiles.Rows
            ' Once the form's exit button reads "Exit", the loop stops before the next row; rows
            ' not yet reached keep "Pending." and get no date.
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If

            'Open file
            If TabFileSelection.SelectedTab.Text <> "Active Document" Then
                ' On the Active Document tab this block is skipped, so those rows never get "File
                ' not found." and each is printed from the current document.
                If System.IO.File.Exists(Row("Path and File Name").ToString) Then
                    Row("Status") = "Opening."
                    System.Windows.Forms.Application.DoEvents()

                    m_oMicroStation.Visible = False
                    m_oMicroStation.Visible = True
                    OpenDesignFile(Row("Path and File Name").ToString, True)
                Else
                    Row("Status") = "File not found."
                End If
            End If

            ' Only a missing file stops the printing steps; any other status means the file was
            ' opened or the active document is used.
            If CStr(Row("Status")) <> "File not found." Then

                'Set printer and paper size
                Row("Status") = "Settings."
                System.Windows.Forms.Application.DoEvents()
                SendCommand("print printername " & Me.sPrinterName)
                SendCommand("print papername " & Me.sPaperName)

                Dim dt As DataTable = Nothing
                'Get model to print from
                For Each Control As Control In Me.m_cntrPrintModelOptions
                    ' Every checked radio button is matched by name, so with several checked, the
                    ' last one in collection order decides dt.
                    If (Control.GetType Is GetType(System.Windows.Forms.RadioButton)) Then
                        If DirectCast(Control, RadioButton).Checked = True Then
                            Select Case Control.Name
                                Case "Option21"
                                    dt = GetActiveModel()
                                Case "Option22"
                                    dt = EnumerateModels(MicroStationDGN.MsdModelType.msdModelTypeNormal, False)
                                Case "Option23"
                                    dt = EnumerateModels(CType(3, MicroStationDGN.MsdModelType), False)
                                Case "Option24"
                                    dt = EnumerateModels(MicroStationDGN.MsdModelType.msdModelTypeSheet, False)
                                Case "Option25"
                                    dt = EnumerateModels(MicroStationDGN.MsdModelType.msdModelTypeNormal, True)
                            End Select
                        End If
                    End If
                Next

                ' Each model in the chosen table is activated by its first column and printed in
                ' turn, so the row's status cycles per model and ends as "Printed OK." after the
                ' last one; Option21 yields just the active model.
                For Each dr As DataRow In dt.Rows
                    'Set active model
                    ActivateModel(dr.Item(0))
                    Row("Status") = "Printing."
                    System.Windows.Forms.Application.DoEvents()
                    SendCommand("print execute")
                    Row("Status") = "Printed OK."
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If
            ' "date" resolves to the Date column because DataTable column lookup ignores case when
            ' only one column matches.
            Row("date") = Microsoft.VisualBasic.Now()
        Next
        Return True
    End Function

    ''' <summary>
    ''' Same setup and row loop as StartBatchPrint, but each opened file is sent export key-ins
    ''' instead of print key-ins.
    ''' </summary>
    Public Function StartBatchConvert( _
    ByRef dgv As DataGridView, _
    ByRef TabFileSelection As TabControl _
    ) As Boolean
        Dim sTmpFileName As String

        'Add columns for file status and date if needed
        If Not dtFiles.Columns.Contains("Status") Then _
            dtFiles.Columns.Add("Status", GetType(System.String))

        'Add status default info.
        For Each Row As DataRow In dtFiles.Rows
            Row("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") Then _
            dtFiles.Columns.Add("Date", GetType(System.DateTime))

        'Start MicroStation
        System.Windows.Forms.Application.DoEvents()

        'its better to use the MicroStation object model instead of MSCMD
        'Start with an empty file in the application folder to avoid the seedfile dialog
        'MicroStation starts as behind the scenes and one has to wait until its started
        'before executing any commands and masks. This then show the MicroStation window
        If Not StartOrAttach(Base.clsUtil.Path_FixTrailingSeparator(Base.clsUtil.GetApplicationDirectoryPath, "") & "empty.dgn") Then
            If Not StartOrAttach("") Then
                MsgBox("Cannot connect to MicroStation!")
                Return False
            End If
        End If

        'make sure user can see regardless of the type of monitor detected at run time
        SetUserDGV1_BatchResults(dgv)

        For Each Row As DataRow In dtFiles.Rows
            If m_oForm1.btnExit.Text = "Exit" Then
                Exit For
            End If

            'Open file
            If TabFileSelection.SelectedTab.Text <> "Active Document" Then
                If System.IO.File.Exists(Row("Path and File Name").ToString) Then
                    Row("Status") = "Opening."
                    System.Windows.Forms.Application.DoEvents()

                    m_oMicroStation.Visible = False
                    m_oMicroStation.Visible = True
                    OpenDesignFile(Row("Path and File Name").ToString, True)
                Else
                    Row("Status") = "File not found."
                End If
            End If

            If CStr(Row("Status")) <> "File not found." Then
                'Determine new file location
                Row("Status") = "Settings."
                System.Windows.Forms.Application.DoEvents()

                ' Example: for C:\jobs\plan.dgn the base name is C:\jobs\plan when converting in
                ' place, or D:\out\plan when sConvertedFileLocation is D:\out\; the extension is
                ' left for the export key-ins.
                If Me.bUseInitialFileLocationConvertion = True Then
                    sTmpFileName = Base.clsUtil.Path_FixTrailingSeparator(System.IO.Path.GetDirectoryName(Row("Path and File Name").ToString), "") & System.IO.Path.GetFileNameWithoutExtension(Row("Path and File Name").ToString)
                Else
                    sTmpFileName = Me.sConvertedFileLocation & System.IO.Path.GetFileNameWithoutExtension(Row("Path and File Name").ToString)
                End If

                'Convert file
                Row("Status") = "Converting."
                System.Windows.Forms.Application.DoEvents()

                'its better to use the MicroStation object model instead of MSCMD
                If bSaveToDWG = True Then
                    ' With base D:\out\plan, the DWG and DXF key-ins get D:\out\plan while V7 and
                    ' V8 get D:\out\plan_v7 and D:\out\plan_v8.
                    SendCommand("export dwg " & sTmpFileName)
                End If
                If bSaveToDXF = True Then
                    SendCommand("export dxf " & sTmpFileName)
                End If
                If bSaveToV7 = True Then
                    SendCommand("export v7 " & sTmpFileName & "_v7")
                End If
                If bSaveToV8 = True Then
                    SendCommand("export v8 " & sTmpFileName & "_v8")
                End If

                ' Set after the enabled key-ins are sent; this method does not read any result
                ' back from SendCommand.
                Row("Status") = "Converted OK."
                System.Windows.Forms.Application.DoEvents()
            End If
            Row("date") = Microsoft.VisualBasic.Now()
        Next

        Return True
    End Function

    ''' <summary>
    ''' MicroStation is connected only when the Active Document tab is selected; the zipping itself
    ''' goes through m_cZip and works on the file paths in dtFiles.
    ''' </summary>
    Public Function StartBatchZip( _
    ByRef dgv As DataGridView, _
    ByRef TabFileSelection As TabControl _
    ) As Boolean
        ' asFilesToZip starts with one slot; the individual branch reuses that slot per row, while
        ' the combined branch grows it.
        Dim asFilesToZip(0) As String, sTmpFileName As String

        'Add columns for file status and date if needed
        If Not dtFiles.Columns.Contains("Status") Then _
            dtFiles.Columns.Add("Status", GetType(System.String))

        'Add status default info.
        For Each Row As DataRow In dtFiles.Rows
            Row("Status") = "Pending."
        Next

        If Not dtFiles.Columns.Contains("Date") Then _
            dtFiles.Columns.Add("Date", GetType(System.DateTime))

        'Start MicroStation
        System.Windows.Forms.Application.DoEvents()

        'its better to use the MicroStation object model instead of MSCMD
        'MicroStation starts as behind the scenes and one has to wait until its started
        'before executing any commands and masks. This then show the MicroStation window
        If TabFileSelection.SelectedTab.Text = "Active Document" Then
            If Not StartOrAttach("") Then
                MsgBox("Cannot connect to MicroStation!")
                Return False
            End If
        End If

        'make sure user can see regardless of the type of monitor detected at run time
        SetUserDGV1_BatchResults(dgv)
        ' Individual mode makes one archive per row and records success or failure on that row
        ' alone.
        If bZipFilesIndividually = True Then
            For Each Row As DataRow In dtFiles.Rows
                If m_oForm1.btnExit.Text = "Exit" Then
                    Exit For
                End If

                'Determine new file location
                If bUseInitialFileLocationZip = True Then
                    sTmpFileName = Base.clsUtil.Path_FixTrailingSeparator(System.IO.Path.GetDirectoryName(Row("Path and File Name").ToString), "") & System.IO.Path.GetFileNameWithoutExtension(Row("Path and File Name").ToString)
                Else
                    sTmpFileName = Me.sConvertedFileLocation & System.IO.Path.GetFileNameWithoutExtension(Row("Path and File Name").ToString)
                End If

                'Zip file
                Row("Status") = "Zipping."
                System.Windows.Forms.Application.DoEvents()

                asFilesToZip(0) = Row("Path and File Name").ToString

                If bUseInitialFileLocationZip = True Then
                    ' In place, the archive sits beside the source with its extension swapped, so
                    ' C:\jobs\plan.dgn becomes C:\jobs\plan.zip.
                    If m_cZip.DoZip(asFilesToZip, System.IO.Path.ChangeExtension(asFilesToZip(0), "zip")) = True Then
                        Row("Status") = "Zipped OK."
                    Else
                        Row("Status") = "Zip Failed."
                    End If
                Else
                    ' Elsewhere, only the file name is kept: C:\jobs\plan.dgn gives plan.zip,
                    ' written as sZipFileLocation followed by plan.zip.
                    sZipFileName = System.IO.Path.ChangeExtension(asFilesToZip(0), "zip")
                    sZipFileName = System.IO.Path.GetFileName(sZipFileName)
                    If m_cZip.DoZip(asFilesToZip, Me.sZipFileLocation & sZipFileName) = True Then
                        Row("Status") = "Zipped OK."
                    Else
                        Row("Status") = "Zip Failed."
                    End If
                End If

                System.Windows.Forms.Application.DoEvents()

                Row("date") = Microsoft.VisualBasic.Now()
            Next
        Else
            ' Combined mode gathers every row's path into one array and makes a single archive
            ' named from sZipFileLocation and sZipFileName; it does not check the exit button.
            Dim iLoop1 As Integer, iLoop2 As Integer
            For iLoop1 = 0 To dtFiles.Rows.Count - 1
                ' The array always keeps one spare slot at the end: with three rows it grows from
                ' 1 to 4 slots, and the trim below cuts it back to 3.
                asFilesToZip(UBound(asFilesToZip)) = dtFiles.Rows(iLoop1).Item("Path and File Name").ToString
                ReDim Preserve asFilesToZip(UBound(asFilesToZip) + 1)
                ' This status is provisional; after DoZip every row is overwritten with "Zipped
                ' OK." or "Zip Failed." together, since one archive holds them all.
                dtFiles.Rows(iLoop1).Item("Status") = "Zipped OK."
            Next

            ReDim Preserve asFilesToZip(UBound(asFilesToZip) - 1)

            ' Example: location D:\out\ and name batch give D:\out\batch.zip.
            If m_cZip.DoZip(asFilesToZip, sZipFileLocation & sZipFileName & ".zip") = True Then
                For iLoop2 = 0 To dtFiles.Rows.Count - 1
                    dtFiles.Rows(iLoop2).Item("Status") = "Zipped OK."
                Next
            Else
                For iLoop2 = 0 To dtFiles.Rows.Count - 1
                    dtFiles.Rows(iLoop2).Item("Status") = "Zip Failed."
                Next
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the full path of MicroStation's active design file, or an empty string when no
    ''' connection can be made or no active document is available.
    ''' </summary>
    Public Function GetActiveDGN_FullName() As String
        If Not StartOrAttach("") Then
            MsgBox("Cannot connect to MicroStation!")
            Return ""
        End If

        ' m_oDesignFile is read only after SetActiveDoc reports success.
        If SetActiveDoc() Then
            Return m_oDesignFile.FullName
        Else
            Return ""
        End If
    End Function
#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Binds the grid to dtFiles, so status changes written to the rows appear as the DoEvents
    ''' calls let it repaint.
    ''' </summary>
    Private Sub SetUserDGV1_BatchResults(ByRef dgv As DataGridView)
        'make sure user can see regardless of the type of monitor detected at run time
        dgv.DataSource = dtFiles
        dgv.AllowUserToAddRows = False
        dgv.AutoGenerateColumns = True
        dgv.BackgroundColor = System.Drawing.Color.White

        ' The first column fills the spare width while columns 1 and 2 get fixed widths; when
        ' dtFiles starts with only the path column, those two are the Status and Date columns
        ' added by the callers, and a table with fewer than three columns makes these indexers
        ' throw.
        dgv.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgv.Columns(1).Width = 80
        dgv.Columns(2).Width = 110
    End Sub
#End Region

End Class
