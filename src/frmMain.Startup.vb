' Brings the main form up: on load it fills the status labels, subscribes to database, validator,
' RFID reader and barcode engine events, stores any detected USB reader name, sets the polling
' timer, connects the reader and starts tag polling. ConnectReader and DisconnectReader pair over
' the _mxeControl field, attaching and detaching the same three handlers, while InitializeScanners
' and UnsubscribeScannerEvents do the same over _barcodeEngine. InitializeScanners chooses
' _activeScanner, which HandleScannerTrigger later drives with action commands. OnLoad and the
' four setup and teardown methods log exceptions instead of passing them on.
Imports DevExpress.XtraEditors

Imports NorthernApex
Imports NorthernApex.RFID.EPCglobal
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.RFID.ThingMagic.TagData
Imports NorthernApex.Zebra.BarcodeEngine
Imports App.Holders

Partial Public Class frmMain
    Inherits Form

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Me.SetDoubleBuffer()

        ' Every step shares one Try, so an exception anywhere skips all later steps, including
        ' reader connection and tag polling.
        Try
            Me.lblVersion.Text = String.Format(StringResources.GetString(5882), My.Application.Info.Version.ToString())

            UpdateStatusLabel()
            UpdateBarcodeStatus()
            ' The resource flag decides the state shown on the label, not a live reader check.
            ShowLabelState(Me.lblReaderStatus, StringResources.GetString(3713), ResourceReader.ReadInt(2424) <> 0)
            ShowLabelState(Me.lblBarcodeStatus, StringResources.GetString(3692), ResourceReader.ReadInt(2428) <> 0)
            Me.lblTagData.Text = Nothing
            Me.lblInstructions.Text = StringResources.GetString(5907)

            AddHandler DBManager.DBConnectionStateChange, AddressOf OnServiceStateChanged

            'Initialize the Form Validator
            _formValidator = New NorthernApex.Windows.Forms.FormValidator()
            AddHandler _formValidator.ControlValidated, AddressOf OnControlValidated
            _formValidator.RegisterValidator(Me.btnExportToFile, "", StringResources.GetString(5952), ResourceReader.ReadInt(2432) <> 0)

            ' Only a non-empty detected name overwrites and saves the configured reader name, so a
            ' failed detection leaves the saved setting untouched.
            MXeControl.DetectUSBReader(_readerName)
            If Not String.IsNullOrEmpty(_readerName) Then
                App.Configuration.ReaderName = _readerName
                App.Configuration.Save()
            End If

            ' CInt rounds the scaled interval to the nearest integer, ties to even, and throws on
            ' overflow, which lands in the Catch below before the reader is connected.
            Me.tmrPolling.Interval = CInt(App.Configuration.PollInterval * ResourceReader.ReadDouble(2436))

            InitializeScanners()
            ConnectReader()
            _tagManager = TagManager.Current
            ' The task is not awaited, so exceptions raised inside polling after its first await
            ' are not seen by this Try.
            Dim pollingTask As Task = StartTagPolling()
        Catch ex As Exception
            Logger.Log(CType(ResourceReader.ReadInt(2444), Logger.LogLevel), StringResources.GetString(6009), Me.Name, StringResources.GetString(6058), ex.Message)
        End Try
    End Sub

    Private Sub OnControlValidated(control As Control, isValid As Boolean)
        ' Whichever control was validated, the write button follows the validity registered for
        ' the export button.
        Me.btnWriteTag.Enabled = _formValidator.IsValid(Me.btnExportToFile)
    End Sub

#Region "MxeControl Initialization/RFID Scanning"

    ''' <summary>
    ''' Replaces any existing reader control before taking Core.MXeControl, so calling this again
    ''' reconnects rather than adding a second reader.
    ''' </summary>
    Private Sub ConnectReader()
        Try
            If _mxeControl IsNot Nothing Then
                If _mxeControl.IsConnected Then
                    _mxeControl.Disconnect()
                End If
                ' The pause runs even when the old control was not connected.
                System.Threading.Thread.Sleep(ResourceReader.ReadInt(2464))
                _mxeControl = Nothing
            End If

            _mxeControl = Core.MXeControl

            AddHandler _mxeControl.ConnectionStatusChanged, AddressOf OnConnectionStatusChanged
            AddHandler _mxeControl.RFIDProcessTimeout, AddressOf OnRfidProcessTimeout
            AddHandler _mxeControl.TagWriteResponse, AddressOf OnTagWriteResponse

            ' With a blank reader name the handlers are still attached, but nothing is connected
            ' or committed.
            If Not String.IsNullOrWhiteSpace(_readerName) Then
                _mxeControl.Connect(_readerName)
                _mxeControl.Antenna = App.Configuration.AntennaSettings
                _mxeControl.Antenna = CType(ResourceReader.ReadInt(2468), Antennas)
                ' Antenna changes are sent to the reader only here, after Connect has succeeded.
                _mxeControl.CommitSettings()
            End If
        Catch ex As Exception
            Logger.Log(CType(ResourceReader.ReadInt(2472), Logger.LogLevel), StringResources.GetString(6009), Me.Name, StringResources.GetString(6071), ex.Message)
        End Try
    End Sub

    Private Sub DisconnectReader()
        Try
            If _mxeControl IsNot Nothing Then
                ' Handlers are removed before Stop, so events raised during shutdown do
                ' not reach this form.
                RemoveHandler _mxeControl.ConnectionStatusChanged, AddressOf OnConnectionStatusChanged
                RemoveHandler _mxeControl.RFIDProcessTimeout, AddressOf OnRfidProcessTimeout
                RemoveHandler _mxeControl.TagWriteResponse, AddressOf OnTagWriteResponse
                _mxeControl.Stop(ResourceReader.ReadInt(2492))
            End If
            ' If Stop throws, this line is skipped and the field keeps the old control.
            _mxeControl = Nothing
        Catch ex As Exception
            Logger.Log(CType(ResourceReader.ReadInt(2496), Logger.LogLevel), StringResources.GetString(6009), Me.Name, StringResources.GetString(6102), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Subscribes before checking counts, so connection changes are heard even when no scanner is
    ''' connected yet.
    ''' </summary>
    Private Sub InitializeScanners()
        Try
            _barcodeEngine = Core.BarcodeEngine
            Dim scanners As Integer = _barcodeEngine.ScannerCount
            AddHandler _barcodeEngine.ScannerConnectionChange, AddressOf OnScannerConnectionChanged
            AddHandler _barcodeEngine.BarcodeRead, AddressOf OnBarcodeRead

            If _barcodeEngine.ConnectedScannerCount > ResourceReader.ReadInt(2516) Then
                ' _activeScanner is overwritten on each pass, so it ends as the last scanner in
                ' the list.
                For Each scanner As scanner In _barcodeEngine.ScannerList
                    _activeScanner = scanner
                    ' Scanners whose model matches the resource string go through
                    ' ConfigureScanner; every other model is only allowed host requests.
                    If scanner.Model <> StringResources.GetString(6131) Then
                        _barcodeEngine.AllowRequestsFromHost(scanner.ScannerID, CType(ResourceReader.ReadInt(2524), USBHostMode), ResourceReader.ReadInt(2528) <> 0, ResourceReader.ReadInt(2532) <> 0)
                    Else
                        ConfigureScanner()
                    End If
                Next
                UpdateBarcodeStatus()
            End If
        Catch ex As Exception
            Logger.Write(CType(ResourceReader.ReadInt(2536), Logger.LogLevel), StringResources.GetString(6142), Me.Name, StringResources.GetString(6195), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' If _barcodeEngine was never set, the resulting exception is caught and logged here.
    ''' </summary>
    Private Sub UnsubscribeScannerEvents()
        Try
            RemoveHandler _barcodeEngine.ScannerConnectionChange, AddressOf OnScannerConnectionChanged
            RemoveHandler _barcodeEngine.BarcodeRead, AddressOf OnBarcodeRead
            _barcodeEngine.Close()
        Catch ex As Exception
            Logger.Write(CType(ResourceReader.ReadInt(2556), Logger.LogLevel), StringResources.GetString(6142), Me.Name, StringResources.GetString(6218), ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Does nothing when no scanner is active; a cradle receives one action itself and one for each
    ''' of two sub-scanners picked by index.
    ''' </summary>
    Private Sub HandleScannerTrigger(claim As Boolean)
        If _activeScanner IsNot Nothing Then
            ' A plain scanner gets two actions on its own ID and then returns, skipping the cradle
            ' path.
            If Not _activeScanner.IsCradle Then
                If claim Then
                    _barcodeEngine.ClaimScanner(_activeScanner.ScannerID)
                End If
                _barcodeEngine.SendAction(_activeScanner.ScannerID, CType(ResourceReader.ReadInt(2576), ActionCommand))
                _barcodeEngine.SendAction(_activeScanner.ScannerID, CType(ResourceReader.ReadInt(2580), ActionCommand))
                Return
            End If

            If claim Then
                _barcodeEngine.ClaimScanner(_activeScanner.ScannerID)
            End If
            _barcodeEngine.SendAction(_activeScanner.ScannerID, CType(ResourceReader.ReadInt(2584), ActionCommand))
            _barcodeEngine.SendAction(_activeScanner.SubScanners(ResourceReader.ReadInt(2588)).ScannerID, CType(ResourceReader.ReadInt(2592), ActionCommand))
            _barcodeEngine.SendAction(_activeScanner.SubScanners(ResourceReader.ReadInt(2596)).ScannerID, CType(ResourceReader.ReadInt(2600), ActionCommand))
        End If
    End Sub

End Class
