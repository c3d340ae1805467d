' Options form that declares controls for reader settings, for connection settings to two SQL
' databases, and for a tag data tab. It also keeps the reader control it is given and shows that
' reader's live information. The constructor builds the controls, stores the view-only flag and
' the reader control, and then subscribes to two reader events. Each event handler re-queues
' itself onto the UI thread before it touches a label. Dispose releases the designer's component
' container before the base form cleans up.
Imports Westwind.Utilities

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets the form's event handlers bind to them through
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtWriteSuccessClear As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRFIDWriteTimeout As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents pnlGalaxyTrackSQLLogin As System.Windows.Forms.Panel
    Friend WithEvents txtGalaxyTrackSQLUser As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtGalaxyTrackSQLPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnTestGalaxyTrackSqlConnectionString As System.Windows.Forms.Button
    Friend WithEvents cbGalaxyTrackUseSQLLogin As System.Windows.Forms.CheckBox
    Friend WithEvents txtGalaxyTrackSqlInitialCatalog As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtGalaxyTrackSQLDataSource As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents btnDatabase As Windows.Forms.Button
    Friend WithEvents GroupBox5 As Windows.Forms.GroupBox
    Friend WithEvents pnlBanjoSqlLogin As Windows.Forms.Panel
    Friend WithEvents txtBanjoSqlUser As Windows.Forms.TextBox
    Friend WithEvents Label8 As Windows.Forms.Label
    Friend WithEvents Label9 As Windows.Forms.Label
    Friend WithEvents txtBanjoSqlPassword As Windows.Forms.TextBox
    Friend WithEvents btnTestBanjoSqlConnectionString As Windows.Forms.Button
    Friend WithEvents cbBanjoUseSqlLogin As Windows.Forms.CheckBox
    Friend WithEvents txtBanjoSqlInitialCatalog As Windows.Forms.TextBox
    Friend WithEvents Label10 As Windows.Forms.Label
    Friend WithEvents txtBanjoSqlDataSource As Windows.Forms.TextBox
    Friend WithEvents Label11 As Windows.Forms.Label
    Friend WithEvents btnTagData As Windows.Forms.Button
    Friend WithEvents tabTagData As Windows.Forms.TabPage
    Friend WithEvents txtMfrCode As Windows.Forms.TextBox
    Friend WithEvents txtStationId As Windows.Forms.TextBox
    Friend WithEvents lblStationId As Windows.Forms.Label
    Friend WithEvents lblMfrCode As Windows.Forms.Label
    Friend WithEvents cboFilterValue As Windows.Forms.ComboBox
    Friend WithEvents lblFilterValue As Windows.Forms.Label

    Protected mReaderCtrl As MXeControl
    ''' <summary>
    ''' Starts at ExpProcCodes.None, stored as a Byte rather than as the enum type.
    ''' </summary>
    Protected mCurrentExpProcCode As Byte = ExpProcCodes.None

#Region "Private Fields"

    ''' <summary>
    ''' Nothing until a tab is recorded.
    ''' </summary>
    Private _currentTab As TabPage = Nothing
    Private _mxeControl As MXeControl = Nothing

    ''' <summary>
    ''' Set only by the constructor's ViewOnly argument.
    ''' </summary>
    Private _isViewOnly As Boolean = False

    Private _formValidator As NorthernApex.Windows.Forms.FormValidator
    Private _cachedPrimaryConnection As String
    Private _cachedSecondaryConnection As String

#End Region

#Region "Constructors"

    ''' <summary>
    ''' InitializeComponent runs first so that the labels the event handlers write to exist before
    ''' any reader event can arrive. M5eCtrl is ByRef, but only the object it refers to at call time
    ''' is stored and subscribed.
    ''' </summary>
    Public Sub New(ViewOnly As Boolean, ByRef M5eCtrl As MXeControl)
        InitializeComponent()
        _isViewOnly = ViewOnly
        _mxeControl = M5eCtrl

        ' Subscribing makes the reader control hold a reference to this form. Its ReaderInformationChange
        ' and RFIDTagsRead events reach this instance for as long as these handlers stay attached.
        AddHandler M5eCtrl.ReaderInformationChange, AddressOf OnReaderInformationChange
        AddHandler M5eCtrl.RFIDTagsRead, AddressOf OnRFIDTagsRead
    End Sub

#End Region

#Region "Reader Events"

    ''' <summary>
    ''' Raised on the reader thread; shows the reader's serial number.
    ''' </summary>
    Private Sub OnReaderInformationChange(sender As MXeControl, ReaderInfo As NorthernApex.RFID.ThingMagic.ReaderInformation, ReaderSerialNumber As String)
        ' When the event is raised on a worker thread, BeginInvoke queues this same method with
        ' the same arguments on the UI thread and returns without waiting. The queued call then
        ' finds InvokeRequired False and sets the label.
        If InvokeRequired Then
            BeginInvoke(New MXeControl.ReaderInformationChangeDelegate(AddressOf OnReaderInformationChange), sender, ReaderInfo, ReaderSerialNumber)
            Return
        End If
        lblRG900Info.Text = ReaderSerialNumber
    End Sub

    ''' <summary>
    ''' Raised on the reader thread; shows how many tags were read.
    ''' </summary>
    Private Sub OnRFIDTagsRead(sender As MXeControl, TagList As List(Of MXeControl.TagActivity))
        ' This uses the same marshalling as OnReaderInformationChange. The label shows only the
        ' size of this batch, so a list of 3 tags displays "3" and replaces the previous count
        ' rather than adding to it.
        If InvokeRequired Then
            BeginInvoke(New MXeControl.RFIDTagsReadDelegate(AddressOf OnRFIDTagsRead), sender, TagList)
            Return
        End If
        lblRG900Status.Text = TagList.Count.ToString()
    End Sub

#End Region

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only when Dispose is called explicitly, so the designer components are
        ' released then and not during finalization. MyBase.Dispose runs in both cases.
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
