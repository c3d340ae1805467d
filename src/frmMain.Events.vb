' Event handlers for the main form, most of which may be raised on background threads and re-post
' themselves to the UI thread with BeginInvoke before touching controls. Service and RFID
' connection changes refresh status labels and start tag polling, and tag-write results and radio
' timeouts update the tag display. Barcode reads load a job, and scanner connection changes set
' the shared _activeScanner field that ConfigureScanner, CheckScanner and RefreshScanner act on.
' _cancellationSource being Nothing is read as "no polling run pending", and tmrPolling repeats
' polling after the first start.
Imports System.Threading
Imports NorthernApex.Zebra.BarcodeEngine
Imports NorthernApex.Logger
Imports Banjo.TagInitializer.ApplicationSettings

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Barcode Engine"

    ''' <summary>
    ''' Does nothing when no scanner is active. A scanner is claimed before scanning is enabled on
    ''' it; a cradle also enables its first attached device, so Devices(0) must exist in that case.
    ''' </summary>
    Private Sub ConfigureScanner()
        If _activeScanner IsNot Nothing Then
            If Not _activeScanner.IsCradle Then
                _barcodeEngine.ClaimScanner(_activeScanner.ScannerID)
                _barcodeEngine.PerformAction(_activeScanner.ScannerID, ActionCommand.SCAN_ENABLE)
                Return
            End If

            _barcodeEngine.ClaimScanner(_activeScanner.ScannerID)
            _barcodeEngine.PerformAction(_activeScanner.ScannerID, ActionCommand.SCAN_ENABLE)
            _barcodeEngine.PerformAction(_activeScanner.Devices(0).ScannerID, ActionCommand.SCAN_ENABLE)
        End If
    End Sub

    Private Sub CheckScanner()
        If _activeScanner IsNot Nothing Then
            ' Pings only the active scanner; with no scanner connected the call is skipped.
            _barcodeEngine.PingScanner(_activeScanner.ScannerID)
        End If
    End Sub

    Private Sub RefreshScanner()
        If _activeScanner IsNot Nothing Then
            _barcodeEngine.ClaimScanner(_activeScanner.ScannerID)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Called by the backgroiund service thread when the servce starts or stops.
    ''' </summary>
    ''' <param name="service">The servce that changed</param>
    Private Sub OnServiceStateChanged(ByVal service As ServiceStatus)
        ' BeginInvoke queues this same call on the UI thread and returns at once, so the
        ' background caller is not blocked and the code below only runs on the UI thread.
        If InvokeRequired Then
            BeginInvoke(New ServiceStateChangedDelegate(AddressOf OnServiceStateChanged), service)
            Return
        End If

        ' Any service change, including names not listed below, starts polling if the form is
        ' visible and no polling run is pending.
        If Visible Then
            ' Checking for a pending run keeps a second polling run from starting while one is
            ' already set up.
            If _cancellationSource Is Nothing Then
                StartTagPolling()
                tmrPolling.Start()
            End If
        End If

        ' Only these two service names drive a label; the label shows true for the Open state and
        ' false for any other state.
        Select Case service.ServiceName
            Case DBManager.GalaxyTrackDB_ServiceName
                ShowLabelState(lblGalaxyTrackDBStatus, service.ServiceName, service.State = ServiceStatus.ServiceState.Open)
            Case DBManager.BanjoDB_ServiceName
                ShowLabelState(lblBanjoDBStatus, service.ServiceName, service.State = ServiceStatus.ServiceState.Open)
        End Select
    End Sub


    Private Sub OnConnectionStatusChanged(ByVal bConnected As Boolean)
        Try
            ' Exceptions here, including any raised by BeginInvoke, are logged rather than
            ' rethrown, so a fault never reaches the thread that raised the event.
            If InvokeRequired Then
                BeginInvoke(New MXeControl.ConnectionStatusChangedDelegate(AddressOf OnConnectionStatusChanged), bConnected)
            Else
                UpdateStatusLabel()
                If Visible Then
                    If _cancellationSource Is Nothing Then
                        StartTagPolling()
                        tmrPolling.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            Log.Write(LogLevel.Error, "Error in ({0}) {1}, e = {2}", Name, "OnConnectionStatusChanged", ex.ToString())
        End Try
    End Sub

    Private Sub OnTagWriteResponse(ByVal sender As Object, ByVal cTag As TagRecord)
        If InvokeRequired Then
            BeginInvoke(New MXeControl.TagWriteResponseDelegate(AddressOf OnTagWriteResponse), sender, cTag)
            Return
        End If
        ProcessTagRecord(cTag)
    End Sub

    Private Sub OnRfidProcessTimeout(ByVal sender As MXeControl)
        If InvokeRequired Then
            BeginInvoke(New MXeControl.RFIDProcessTimeoutDelegate(AddressOf OnRfidProcessTimeout), sender)
            Return
        End If
        ' Stops the tag write before the red error is shown and the progress panel is hidden.
        _mxeControl.StopWriteTag()
        SetLabelStyle(lblTagDisplayStatusMsg, "Error Writing Tag: Radio Timeout", Color.White, Color.Red)
        ProgressPanel1.Visible = False
    End Sub


    ''' <summary>
    ''' Set by the BarcodeEngine to indicate that a barcode was read.
    ''' </summary>
    ''' <param name="scanner">Scanner that read the code.</param>
    ''' <param name="barcode">The barcode object.</param>
    Private Sub OnBarcodeRead(ByVal scanner As scanner, ByVal barcode As BarcodeScanData)
        If (InvokeRequired) Then
            BeginInvoke(New BarcodeEngine.BarcodeReadDelegate(AddressOf OnBarcodeRead), scanner, barcode)
            Return
        End If
        ' Surrounding whitespace is trimmed so LoadJob gets only the decoded content.
        Dim barcodeContent As String = barcode.DecodedData.Trim()
        LoadJob(barcodeContent)
    End Sub


    ''' <summary>
    ''' Barcode scanner connection/disconnection event.
    ''' </summary>
    ''' <param name="scanner">The scanner reporting a change</param>
    ''' <param name="connected">The connected/disconnected state of the scanner</param>
    Private Sub OnScannerConnectionChanged(ByVal scanner As scanner, ByVal connected As Boolean)
        If InvokeRequired Then
            BeginInvoke(New BarcodeEngine.ScannerConnectionChangeDelegate(AddressOf OnScannerConnectionChanged), scanner, connected)
            Return
        End If

        If connected Then
            ' The most recently connected scanner becomes the active one, and any disconnect
            ' clears it whichever scanner reported.
            _activeScanner = scanner
            ' A scanner on port "COM8" is stored as active but not activated in USB COM mode.
            If scanner.PortName <> "COM8" Then
                _barcodeEngine.ActivateScanner(_activeScanner.ScannerID, USBHostMode.USB_COM, True, True)
            End If
        Else
            _activeScanner = Nothing
        End If

        UpdateBarcodeStatus()

        Log.Write(LogLevel.Debug, "Barcode scanner {0} connection change on port {1} ({2}), connected = {3}", scanner.ScannerID, scanner.PortPath, scanner.ModelNumber, IIf(connected, "True", "False"))
    End Sub


    Private Sub ShowDropDownMenu(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMenu.Click
        ' Opens the menu below and to the left of a point 15 pixels right of the button's top-left
        ' corner, in screen coordinates.
        cmsMenu.Show(btnMenu.PointToScreen(New Point(15, 0)), ToolStripDropDownDirection.BelowLeft)
    End Sub


    Private Sub OnExitClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Close()
    End Sub

    Private Sub OnPollingTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrPolling.Tick
        ' Each tick starts another polling run; the returned Task is not awaited, so the handler
        ' returns immediately.
        Dim pollingTask As Task = StartTagPolling()
    End Sub

    Private Sub InitializeForm(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        CenterToScreen()
    End Sub

End Class
