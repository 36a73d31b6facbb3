' Declares part of a designer-generated Windows Forms form: its controls, a few private state
' fields, and the Dispose override. Each control is a Friend WithEvents field, so event handlers
' can attach to it with Handles clauses. Dispose releases the designer's component container
' before the base form cleans up.
Imports System.Drawing.Printing
Imports System.Management

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents fields are Nothing until the controls are created and assigned. Reassigning one
    ''' moves its Handles-bound handlers to the new object.
    ''' </summary>
    Friend WithEvents txtZipFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chkSaveToDWG As System.Windows.Forms.CheckBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    ''' <summary>
    ''' The three grids on this form share the Base.UserDGV1 type, so any change to that type
    ''' affects all of them.
    ''' </summary>
    Friend WithEvents UserDGV1_BatchResults As Base.UserDGV1
    Friend WithEvents tabFilesSelection_BatchResults As System.Windows.Forms.TabControl
    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage10 As System.Windows.Forms.TabPage
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Option24 As System.Windows.Forms.RadioButton
    Friend WithEvents Option25 As System.Windows.Forms.RadioButton
    Friend WithEvents TabFileSelection As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents btnExportToExcelDragDrop As System.Windows.Forms.Button
    Friend WithEvents UserDGV_DragDrop As Base.UserDGV1
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents optDuplicatesYes As System.Windows.Forms.RadioButton
    Friend WithEvents optDuplicatesNo As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSelectFolderListTab As System.Windows.Forms.Button
    Friend WithEvents txtUseFolderListTab As System.Windows.Forms.TextBox
    Friend WithEvents optFileLocationInExcelLoadList As System.Windows.Forms.RadioButton
    Friend WithEvents optUseFolderLoadList As System.Windows.Forms.RadioButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtReadStartAtRow As System.Windows.Forms.TextBox
    Friend WithEvents txtReadLookUpColumn As System.Windows.Forms.TextBox
    Friend WithEvents txtReadSheetNumber As System.Windows.Forms.TextBox
    Friend WithEvents btnSelectExcelFile As System.Windows.Forms.Button
    Friend WithEvents txtReadDataFromFile As System.Windows.Forms.TextBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents btnExportToExcelSearchFolders As System.Windows.Forms.Button
    Friend WithEvents txtSelectFiles_SearchFoldersTab As System.Windows.Forms.TextBox
    Friend WithEvents txtSelectFolder_SearchFoldersTab As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnSelectFiles_SearchFoldersTab As System.Windows.Forms.Button
    Friend WithEvents btnSelectFolder_SearchFoldersTab As System.Windows.Forms.Button
    Friend WithEvents chkUseSubFolders As System.Windows.Forms.CheckBox
    Friend WithEvents UserDGV1_SearchFolders As Base.UserDGV1
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents optProcessActiveDoc As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' Private per-form state that only code inside Form1 can reach. The counters start at zero,
    ''' and the object references start as Nothing until assigned.
    ''' </summary>
    Private m_cBatch As clsBatch
    Private m_cMainFormSettings As Base.clsMainFormSettings
    Private m_lFilesFound As Integer
    Private m_lFilesNotFound As Integer

    ''' <summary>
    ''' PaperSize comes from the System.Drawing.Printing import.
    ''' </summary>
    Private m_oPaperSize As PaperSize
    'all work books that have been loaded into excel
    Public Shared m_oAllWorkbooks() As Object
    ''' <summary>
    ''' Also declared without bounds, so it stays Nothing until assigned or sized.
    ''' </summary>
    Private m_sAllFileNames() As String
    Private m_sSplicedFileName As String

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base form is disposed even if disposing the container throws.
        Try
            ' disposing is False on the finalizer path, where managed objects must not be touched.
            ' components stays Nothing when the designer added no components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base class then releases the form's window handle and child controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
