' Exposes readiness checks for the form: startup flags, the RFID reader connection, two database
' services and the barcode engine, each evaluated anew on every read. On closing, the form
' unsubscribes scanner events and then disposes the thread manager array along with the RFID
' control.
Imports NorthernApex
Imports System.Threading
Imports System.Drawing.Imaging
Imports Westwind.Utilities
Imports System.Security.Permissions
Imports System.Math
Imports System.Net.Mail
Imports NorthernApex.Zebra.BarcodeEngine
Imports NorthernApex.RFID.ThingMagic
Imports Microsoft.VisualBasic.ApplicationServices
Imports NorthernApex.Threading
Imports EPCglobal = NorthernApex.RFID.EPCglobal

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents NorthernApexRFIDLogo225x1331 As NorthernApex.NorthernApexRFIDLogo225x133

    ' Startup flags, all unset until the startup steps set them
    Private VersionLabelSet As Boolean
    Private ProgramDirectorySet As Boolean
    Private CurrentUserPropertySet As Boolean

    ' Ready Properties
    Public ReadOnly Property AppReady As Boolean
        Get
            ' True only once every startup step has set its flag; any flag still False keeps the
            ' app not ready.
            Return VersionLabelSet _
                    AndAlso ProgramDirectorySet _
                    AndAlso CurrentUserPropertySet
        End Get
    End Property

    Public ReadOnly Property RFIDReady As Boolean
        Get
            ' A missing control counts as not ready rather than throwing.
            Return If(_mxeControl Is Nothing, False, _mxeControl.IsConnected)
        End Get
    End Property

    Public ReadOnly Property BanjoDBReady As Boolean
        Get
            Return DBManager.IsServiceRunning(DBManager.BanjoDB_ServiceName)
        End Get
    End Property

    Public ReadOnly Property GalaxyDBReady As Boolean
        Get
            Return DBManager.IsServiceRunning(DBManager.GalaxyTrackDB_ServiceName)
        End Get
    End Property

    Public ReadOnly Property BarcodeConnected As Boolean
        Get
            ' Needs at least two status events: a count of 1 reads False, and 2 reads True.
            Return If(_barcodeEngine Is Nothing, False, _barcodeEngine.StatusEventCount > 1)
        End Get
    End Property

    Protected Overrides Sub OnFormClosing(e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        Call UnsubscribeScannerEvents()

        ' Runs after the scanner events are unsubscribed, so the thread manager is disposed last.
        Call NorthernApex.Threading.ThreadManager.DisposeOfThreadManagerArray(1000, _mxeControl)

    End Sub

End Class
