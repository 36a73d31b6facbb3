' Builds the main form: after designer setup it logs program start and loads saved form settings,
' then either collapses three panels (later runs) or resets output and location options (first
' run). It also holds Excel, printer, spool-path, grid-export and zip helpers.
Imports System.Drawing.Printing



Imports System.Data.OleDb




Imports Base
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Dim m_cExcel As New clsExcel

    Dim m_oPrinterSettings As New PrinterSettings
    ''' <summary>
    ''' The trailing backslash lets file names be appended directly to the per-user application data
    ''' folder.
    ''' </summary>
    Dim m_sSpoolPath As String = Application.UserAppDataPath & "\"
    Dim m_sSplicedFilePattern As String = "$__TEMP__oo"

    Dim WithEvents m_cDGV_to_XLS As New clsDGV_to_XLS

    ''' <summary>
    ''' zip and unzip object (uses type DoneWithFileEvent)
    ''' </summary>
    Dim WithEvents m_cZip As New clsZip

    Public Sub New()

        InitializeComponent()

        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.ProgramStart, "", "")

        ' Settings are loaded only after InitializeComponent, so the controls already exist.
        m_cMainFormSettings = New clsMainFormSettings
        m_cMainFormSettings.LoadFormSettings(Me)

        If Not m_cMainFormSettings.FirstRunOnThisPC Then
            ' Hide handlers are called directly, not through user clicks.
            lblHide1_Click(Nothing, Nothing)
            lblHide2_Click(Nothing, Nothing)
            lblHide3_Click(Nothing, Nothing)
        Else
            chkConfirmEachPlot.Checked = False
            chkSaveToDWG.Checked = False
            chkSaveToDXF.Checked = False
            chkSaveToV7.Checked = False
            chkSaveToV8.Checked = False
            radUseInitialFileLocationConvertion.Checked = True
            radUseInitialFileLocationZip.Checked = True
        End If

        ' Each panel moves to x = -2 and keeps its current Y.
        TableLayoutPanel1.Location = New System.Drawing.Point(-2, TableLayoutPanel1.Location.Y)
        TableLayoutPanel2.Location = New System.Drawing.Point(-2, TableLayoutPanel2.Location.Y)
        TableLayoutPanel3.Location = New System.Drawing.Point(-2, TableLayoutPanel3.Location.Y)

    End Sub

    Private Sub btnr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnr.Click
        Dim f As New tfr


        f.ShowDialog()
        ' A form shown with ShowDialog is not disposed when closed, so it is disposed here.
        f.Dispose()


    End Sub

    Private Sub ShowSplash()
        Dim dlg As New frmSplashScreen
        ' Show is non-modal, so this returns at once.
        dlg.Show()
    End Sub

End Class
