' Backs the main form's job workflow: a scanned or typed code is looked up as a job, the job's
' part and quantity set up the tag manager, and each write result advances through the tags until
' the quantity is reached. LoadJob feeds UpdateQuantity, which resets _processedCount and clears
' the reader's write buffer. OnWriteTagClicked hands the tag from _tagManager.PeekNextTag to
' _mxeControl, and ProcessTagRecord handles each outcome and advances the queue with GetNextTag.
' The options handler snapshots settings, shows the dialog, then reapplies only the settings that
' changed.
Imports System.Threading
Imports App.Holders
Imports NorthernApex
Imports NorthernApex.Banjo
Imports NorthernApex.Logger
Imports NorthernApex.RFID.EPCglobal

Partial Public Class frmMain
    Inherits Form

#Region "Fields"

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Runs only after VerifyPassword accepts the options password. Settings are read before the
    ''' dialog and compared afterwards, so only edited values touch the reader, timer, labels or
    ''' log.
    ''' </summary>
    Private Sub ApplyConfiguration(sender As Object, e As EventArgs) Handles mnuOptions.Click
        Dim allowed As Boolean = VerifyPassword(App.Configuration.OptionsPassword)
        If allowed Then
            Dim f As New frmOptions(If(allowed, 1, 0) = ResourceReader.ReadInt(2772), _mxeControl)
            Try
                Dim originalBufferSize As Byte = App.Configuration.PrintPageBufferSize
                Dim originalTimeout As Double = App.Configuration.PrintTimeout
                Dim originalPort As String = App.Configuration.MoxyScreenCOM
                Dim originalReportTime As Double = App.Configuration.reporttime
                Dim originalPluginLogging As Boolean = App.Configuration.PrinterPluginLogging

                ' Both connection strings are rebuilt from configuration before and after the
                ' dialog, so comparing them shows whether any part of either connection changed.
                Dim originalSecondaryConnection As String = ConfigPaths.BuildSecondaryConnectionString()
                Dim originalPrimaryConnection As String = ConfigPaths.BuildPrimaryConnectionString()

                ' Any running polling is cancelled while the dialog is open. StartTagPolling below
                ' restarts it however the dialog was closed.
                If _cancellationSource IsNot Nothing Then
                    _cancellationSource.Cancel()
                End If
                Dim result As DialogResult = f.ShowDialog

                If originalBufferSize <> App.Configuration.PrintPageBufferSize Then
                    _tagManager.MaxImageQueueSize = App.Configuration.PrintPageBufferSize
                End If

                ' An open port is closed if its name differs from the configured port. The block
                ' below then reopens it under the configured name.
                If _mxeControl.IsConnected Then
                    ' The third argument of String.Compare is the ignore-case flag, taken from a
                    ' resource value. An open connection is stopped only when its port name
                    ' differs from the configured one.
                    If String.Compare(_mxeControl.ComPort, App.Configuration.MoxyScreenCOM, ResourceReader.ReadInt(2776) <> 0) <> 0 Then
                        _mxeControl.Stop(ResourceReader.ReadInt(2780))
                    End If
                End If
                ' This also runs when the reader was never connected, so closing the options
                ' dialog always tries to connect.
                If Not _mxeControl.IsConnected Then
                    _mxeControl.ComPort = App.Configuration.MoxyScreenCOM
                    _mxeControl.ConnectMoxy()
                End If

                If originalTimeout <> App.Configuration.PrintTimeout Then
                    _mxeControl.SetTimeout(App.Configuration.PrintTimeout)
                End If

                If originalReportTime <> App.Configuration.reporttime Then
                    ' The timer interval is reporttime multiplied by a resource factor, with the
                    ' fraction dropped.
                    tmrStatus.Interval = CInt(Math.Truncate(App.Configuration.reporttime * ResourceReader.ReadDouble(2784)))
                End If

                If String.Compare(originalSecondaryConnection, ConfigPaths.BuildSecondaryConnectionString(), ResourceReader.ReadInt(2792) <> 0) <> 0 Then
                    ShowLabelState(lblBanjoDBStatus, StringResources.GetString(3713), ResourceReader.ReadInt(2796) <> 0)
                End If
                If String.Compare(originalPrimaryConnection, ConfigPaths.BuildPrimaryConnectionString(), ResourceReader.ReadInt(2800) <> 0) <> 0 Then
                    ShowLabelState(lblGalaxyTrackDBStatus, StringResources.GetString(3692), ResourceReader.ReadInt(2804) <> 0)
                End If

                StartTagPolling()

                ' The log restarts at Debug when plugin logging is on and Info otherwise, as in
                ' SetLoggingLevel. A log entry then records the new state.
                If originalPluginLogging <> App.Configuration.PrinterPluginLogging Then
                    NADebug.StopLogging()
                    If App.Configuration.PrinterPluginLogging Then
                        NADebug.StartLogging(NADebug.CreateLog(LogLevel.Debug))
                    Else
                        NADebug.StartLogging(NADebug.CreateLog(LogLevel.Info))
                    End If
                    NADebug.WriteLog(LogLevel.Info, StringResources.GetString(6484), New Object() {If(App.Configuration.PrinterPluginLogging, StringResources.GetString(6540), StringResources.GetString(6523))})
                End If
            Finally
                ' Finally disposes the dialog even if applying a setting throws.
                If f IsNot Nothing Then
                    f.Dispose()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears every job and tag field and returns to the barcode tab with focus in the input, ready
    ''' for the next scan.
    ''' </summary>
    Private Sub ResetDisplay(sender As Object, e As EventArgs) Handles btnResetTag.Click
        lblJobOrder.Text = Nothing
        lblPartNumber.Text = Nothing
        lblQuantity.Text = Nothing
        lblMessageValue.Text = Nothing
        lblDetail.Text = Nothing
        lblLastTagIdValue.Text = Nothing
        RefreshScanner()
        txtBarcode.Text = Nothing
        lblBarcodeStatusMessage.Text = ""
        tabMain.SelectedTab = tabBarcode
        txtBarcode.Focus()
    End Sub

    Private Sub OnSearchRequested(sender As Object, e As EventArgs) Handles btnLookUp.Click
        LoadJob(txtBarcode.Text)
    End Sub

    ''' <summary>
    ''' Nothing is started without a reader object. The tag comes from PeekNextTag, and
    ''' ProcessTagRecord later calls GetNextTag to move on once the outcome is known.
    ''' </summary>
    Private Sub OnWriteTagClicked(sender As Object, e As EventArgs) Handles btnWriteTag.Click
        If _mxeControl IsNot Nothing Then
            tmrStatus.Enabled = ResourceReader.ReadInt(2828) <> 0
            btnStopScan.Enabled = ResourceReader.ReadInt(2832) <> 0
            SetLabelStyle(lblTagDisplayStatusMsg, StringResources.GetString(6555), Color.White, Color.Blue)
            StartWriteTag(_tagManager.PeekNextTag())
        End If
    End Sub

#End Region

#Region "Other"

    ''' <summary>
    ''' changes the look of the label depending on what state the incomming object is
    ''' </summary>
    ''' <param name="lbl"></param>
    ''' <param name="msg"></param>
    ''' <param name="fore"></param>
    ''' <param name="back"></param>
    Private Sub SetLabelStyle(ByVal lbl As Label, ByVal msg As String, ByVal fore As Color, ByVal back As Color)

        lbl.Text = msg

        lbl.ForeColor = fore

        lbl.BackColor = back
    End Sub

    ''' <summary>
    ''' Restarts logging at Debug or Info from the current PrinterPluginLogging setting, without
    ''' writing a log entry.
    ''' </summary>
    Public Sub SetLoggingLevel()
        Dim loglvl As LogLevel = LogLevel.Info
        NADebug.StopLogging()
        If App.Configuration.PrinterPluginLogging Then
            loglvl = LogLevel.Debug
        End If
        NADebug.StartLogging(NADebug.CreateLog(loglvl))
    End Sub

    Private Sub LoadJob(ByVal code As String)
        ' A "/$" scanner prefix is removed, e.g. "/$12345" becomes "12345", and the stripped code
        ' is written back to the box.
        If code.StartsWith("/$") Then
            code = code.Substring(2)
        End If
        txtBarcode.Text = code
        lblBarcodeStatusMessage.Text = Nothing

        ' _currentJob is replaced even when the lookup fails. On failure only the error message is
        ' shown and the display is not updated.
        _currentJob = DBManager.LookupBanjoJobByJobNo(code)
        If _currentJob.IsError Then
            lblBarcodeStatusMessage.Text = _currentJob.ErrMsg
            Return
        End If

        CheckScanner()
        lblJobOrder.Text = _currentJob.JobOrder
        lblPartNumber.Text = _currentJob.fparent
        lblQuantity.Text = CStr(_currentJob.fquantity)
        tabMain.SelectedTab = tabDisplayRecord
        UpdateQuantity()
    End Sub

    Private Sub UpdateQuantity()
        ' The quantity is truncated, so 12.7 gives 12. The count reset and buffer clear happen
        ' only for 1 or more, so a zero quantity leaves _processedCount from the previous job.
        _tagManager.ValveNumber = _currentJob.fparent
        _tagManager.MaxImageQueueSize = App.Configuration.PrintPageBufferSize
        _quantity = CInt(Math.Truncate(_currentJob.fquantity))

        If _quantity >= 1 Then
            _processedCount = 0
            RefreshTagDisplay()
            _mxeControl.ClearWriteTagBuffer()
        End If
    End Sub

    ''' <summary>
    ''' The stop button state is always set. Restarting the timer and clearing the barcode input
    ''' happen only when enabled is True.
    ''' </summary>
    Private Sub SetControlsEnabled(ByVal enabled As Boolean)
        lblMessageValue.Text = Nothing
        btnStopScan.Enabled = ResourceReader.ReadInt(2856) <> 0
        If enabled Then
            tmrStatus.Enabled = ResourceReader.ReadInt(2860) <> 0
            txtBarcode.Text = Nothing
            lblBarcodeStatusMessage.Text = Nothing
        End If
    End Sub

    Private Sub StartWriteTag(ByVal valve As VALVE128)
        _mxeControl.StartWriteTag(ResourceReader.ReadInt(2864), valve)
    End Sub

#End Region

#Region "Tag Records"

    ''' <summary>
    ''' A success saves an Initialize observation with the tag's TID, counts it, advances the queue
    ''' and shows the TID. NoTagFound also advances the queue, skipping that tag without counting
    ''' it. WriteFail leaves the queue where it is. Both failures show LastError in yellow on red.
    ''' </summary>
    Private Sub ProcessTagRecord(ByVal record As TagRecord)

        If record.IsSuccess Then
            SaveObservation(CType(record.NewTag, VALVE128), record.TIDAsString, TagObservation.ObservationType.Initialize)
            _processedCount += 1
            _tagManager.GetNextTag()
            SetLabelStyle(lblTagDisplayStatusMsg, StringResources.GetString(6643), Color.White, Color.Green)
            lblLastTagIdValue.Text = CType(record.NewTag, VALVE128).PartRFIDTID
            RefreshTagDisplay()
        Else
            Select Case record.ErrorCode
                Case TagRecord.TagError.NoTagFound
                    _tagManager.GetNextTag()
                    RefreshTagDisplay()
                Case TagRecord.TagError.WriteFail

            End Select
            SetLabelStyle(lblTagDisplayStatusMsg, record.LastError, Color.Yellow, Color.Red)
        End If
        btnStopScan.Enabled = ResourceReader.ReadInt(2884) <> 0
        ' And does not short-circuit, so both tests are always evaluated. With a quantity of 10
        ' and 10 processed, the middle test is False, so this branch runs only if that resource
        ' flag reads as zero.
        If _quantity > ResourceReader.ReadInt(2888) And (_processedCount < _quantity) = (ResourceReader.ReadInt(2892) <> 0) Then
            SetLabelStyle(lblTagDisplayStatusMsg, StringResources.GetString(6692), Color.White, Color.Green)
            SetControlsEnabled(ResourceReader.ReadInt(2896) <> 0)
        End If

    End Sub

#End Region

End Class
