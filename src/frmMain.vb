' Declares the designer half of the main form: its DevExpress and WinForms controls, three regular
' expressions for tag IDs, and form-level state for barcode scanning, reader control and job
' counting. The constructor first builds every control through InitializeComponent and only then
' runs startup configuration on the finished form. Dispose releases the designer's component
' container before handing off to the base form.
Imports NorthernApex
Imports NorthernApex.Windows
Imports NorthernApex.Windows.Forms
Imports NorthernApex.Zebra.BarcodeEngine
Imports NorthernApex.RFID
Imports NorthernApex.RFID.BleroReader
Imports NorthernApex.RFID.EPCglobal
Imports System.Threading
Imports DevExpress.XtraEditors
Imports NorthernApex.RFID.CaenRFidReader
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.Banjo
Imports NorthernApex.Banjo.Data
Imports NorthernApex.Banjo.Data.BanjoData
Imports NorthernApex.Banjo.Manager.BanjoManager
Imports App.Holders

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods in the class attach to these controls' events through Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents picOmega As PictureBox
    Friend WithEvents TabControl As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tabDisplayRecord As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents btnStopScan As Button
    Friend WithEvents tabError As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents lblBarcodeStatus As Label
    Friend WithEvents lblReaderStatus As Label
    Friend WithEvents lblGalaxyTrackDBStatus As Label
    Friend WithEvents lblVersion As Label
    Friend WithEvents btnMenu As Button
    Friend WithEvents cmsMenu As ContextMenuStrip
    Friend WithEvents mnuOptions As ToolStripMenuItem
    Friend WithEvents mnuSep1 As ToolStripSeparator
    Friend WithEvents mnuExit As ToolStripMenuItem
    Friend WithEvents tabBarcode As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents txtBarcode As TextBox
    Friend WithEvents lblBarcodeStatusMessage As Label
    Friend WithEvents btnLookUp As Button
    Friend WithEvents lblTagDisplayStatusMsg As Label
    Friend WithEvents tmrFlashCount As System.Windows.Forms.Timer
    Friend WithEvents btnWriteTag As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents tabStartup As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ProgressPanel1 As DevExpress.XtraWaitForm.ProgressPanel
    Friend WithEvents lblLogOnStatusMessage As Label
    Friend WithEvents lblJobOrder As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents lblQuantity As Label
    Friend WithEvents lblPartNumber As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents lblLastTagIdValue As Label
    Friend WithEvents lblLastTagId As Label
    Friend WithEvents lblNextTagIdValue As Label
    Friend WithEvents lblCountStatus As Label
    Friend WithEvents lblCount As Label
    Friend WithEvents lblNextTagId As Label
    Friend WithEvents lblBanjoDBStatus As Label
    Friend WithEvents lblMessageValue As Label

    ''' <summary>
    ''' Accepts an optional leading C, then five uppercase letters or digits, a hyphen and four
    ''' digits; for example, both AB12C-0042 and CAB12C-0042 match.
    ''' </summary>
    Private Const LooseTagIdPattern As String = "^((C)?[A-Z0-9]{5}-[0-9]{4})$"
    ''' <summary>
    ''' Requires the leading C, so CAB12C-0042 matches but AB12C-0042 does not.
    ''' </summary>
    Private Const StrictTagIdPattern As String = "^C[A-Z0-9]{5}-[0-9]{4}$"
    ''' <summary>
    ''' Forbids the leading C: AB12C-0042 matches, while CAB12C-0042 fails because six characters
    ''' come before the hyphen.
    ''' </summary>
    Private Const BareTagIdPattern As String = "^([A-Z0-9]{5}-[0-9]{4})$"

    ''' <summary>
    ''' FormValidator object used for 'Factory' Object for validating
    ''' Form and Controls.
    ''' </summary>
    Private _formValidator As FormValidator

    Private _barcodeEngine As NorthernApex.Zebra.BarcodeEngine.BarcodeEngine
    Private _activeScanner As NorthernApex.Zebra.BarcodeEngine.scanner = Nothing
    Private _currentJob As BanjoJob = Nothing
    ''' <summary>
    ''' The field initializer runs before the constructor body, so this instance already exists when
    ''' InitializeComponent is called.
    ''' </summary>
    Private _mxeControl As MXeControl = New MXeControl
    Private _readerName As String = String.Empty
    Private _controlState As MXeControl.CtrlState = MXeControl.CtrlState.Idle
    Private _tagManager As TagManager
    Private _quantity As Integer
    Private _processedCount As Integer
    Private _cancellationSource As System.Threading.CancellationTokenSource

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent so that every control already exists when the following
        ' setup calls work on the form.
        InstanceHolder1292.Run()
        StartupApplication.ConfigureForm(Me)
        ' The integer read from resources is converted to DevExpress's three-state DefaultBoolean
        ' and passed with the result obtained for this form.
        StaticHolder0882.Invoke(InstanceHolder0982.Invoke(Me), CType(ResourceReader.ReadInt(2968), DevExpress.Utils.DefaultBoolean))
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if releasing the component
        ' container throws.
        Try
            ' When called from finalization, disposing is False and the managed components are
            ' left alone.
            If disposing Then
                If _components IsNot Nothing Then
                    _components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
