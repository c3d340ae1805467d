' Refreshes the main form's status displays, logs tag observations and runs background database
' connection checks. Form state is shared across these methods: _tagManager, _quantity and
' _processedCount feed the tag and count labels, while _mxeControl and _barcodeEngine decide the
' reader and scanner indicators. When a device object is absent, the fallback values come from
' ResourceReader.ReadInt, and all shown text comes from StringResources. StartTagPolling keeps
' only its latest run live through the shared _cancellationSource.
Imports System.Threading
Imports App.Holders
Imports NorthernApex
Imports NorthernApex.Banjo
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.FTDI


Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Stamps a new observation with the local current time and an antenna number read from
    ''' resources, then logs it through DBManager. On success, the write button's state is set from
    ''' a resource flag. On failure, dbr.ErrMsg is shown in white on red.
    ''' </summary>
    Private Sub SaveObservation(valve As VALVE128, tagRFID As String, obsType As TagObservation.ObservationType)

        Dim obs As TagObservation
        obs = New TagObservation
        obs.ObservationDate = DateTime.Now()
        obs.ObsType = obsType
        obs.RFIDTID = tagRFID
        obs.TagId = valve

        obs.Antenna = ResourceReader.ReadInt(2900)

        Dim dbr As DBResponse = DBManager.LogTagObservation(obs)

        ' The early return keeps the success path from overwriting the message label.
        If Not dbr.IsError Then
            btnWriteTag.Enabled = ResourceReader.ReadInt(2904) <> 0
            Return
        End If

        SetLabelStyle(lblMessageValue, dbr.ErrMsg, Color.White, Color.Red)

    End Sub

    ''' <summary>
    ''' Shows the PartRFIDTID of the valve returned by PeekNextTag, or a resource message when there
    ''' is none. If the peek throws, its message is shown in red instead. The count label and reset
    ''' button are updated afterwards in every case.
    ''' </summary>
    Private Sub RefreshTagDisplay()

        Dim valveBadgeIDLabel As Label = lblNextTagIdValue
        Dim valveBadgeStatusLabel As Label = lblTagStatus
        Dim valveBadgeLine2Label As Label = lblCountStatus
        Dim resetValveBadgeButton As Button = btnResetTag

        ' This default flag applies when no valve is found or the peek throws; only a found valve
        ' replaces it with the second flag.
        Dim isProgrammed As Boolean = ResourceReader.ReadInt(2908) <> 0

        Try
            Dim nextValve As VALVE128 = _tagManager.PeekNextTag()
            If nextValve IsNot Nothing Then
                valveBadgeIDLabel.Text = nextValve.PartRFIDTID
                isProgrammed = ResourceReader.ReadInt(2912) <> 0
                valveBadgeStatusLabel.Text = Nothing
            Else
                valveBadgeStatusLabel.Text = StringResources.GetString(6721)
            End If

            valveBadgeStatusLabel.ForeColor = Color.Black
        Catch ex As Exception
            valveBadgeStatusLabel.Text = ex.Message
            valveBadgeStatusLabel.ForeColor = Color.Red
        End Try

        UpdateCountLabel(valveBadgeLine2Label)
        resetValveBadgeButton.Enabled = isProgrammed

    End Sub

    ''' <summary>
    ''' Chooses between three formats by comparing _quantity with a resource threshold. For example,
    ''' with 3 processed out of 10 above that threshold, the format receives 3, 10 and 7
    ''' (remaining). At or below the threshold, only the processed count is shown.
    ''' </summary>
    Private Sub UpdateCountLabel(cLabel As Label)
        If _quantity > ResourceReader.ReadInt(2916) Then
            If _processedCount < _quantity Then
                cLabel.Text = String.Format(StringResources.GetString(6740), _processedCount, _quantity, _quantity - _processedCount)
            Else
                cLabel.Text = String.Format(StringResources.GetString(6795), _processedCount, _quantity)
            End If
        Else
            cLabel.Text = String.Format(StringResources.GetString(6840), _processedCount)
        End If
    End Sub

    Private Sub UpdateStatusLabel()

        ' Only the low byte of the resource value counts as the fallback state; a live _mxeControl
        ' overrides both the state and the version text.
        Dim isDevConnected As Boolean = (ResourceReader.ReadInt(2920) And &HFF) <> 0
        Dim fwVersion As String = StringResources.GetString(6847)

        If _mxeControl IsNot Nothing Then
            isDevConnected = _mxeControl.IsConnected
            fwVersion = _mxeControl.GetVersion
        End If

        lblReaderStatus.Text = String.Format(StringResources.GetString(6854), fwVersion)

        ' Disconnected shows white on red and connected shows black on green, the same scheme used
        ' by the other status labels.
        If Not isDevConnected Then
            lblReaderStatus.ForeColor = Color.White
        Else
            lblReaderStatus.ForeColor = Color.Black
        End If
        lblReaderStatus.BackColor = If(isDevConnected, Color.LimeGreen, Color.Red)

    End Sub

    ''' <summary>
    ''' Appends one of two resource suffixes to the note, chosen by isOnline, and applies the
    ''' green/red colour scheme.
    ''' </summary>
    Private Sub ShowLabelState(stateLabel As Label, note As String, isOnline As Boolean)

        stateLabel.BackColor = If(isOnline, Color.LimeGreen, Color.Red)
        stateLabel.ForeColor = If(isOnline, Color.Black, Color.White)

        If isOnline Then
            stateLabel.Text = note & StringResources.GetString(6877)
            Return
        End If
        stateLabel.Text = note & StringResources.GetString(6898)

    End Sub

    Private Sub UpdateBarcodeStatus()

        ' When a barcode engine exists, the scanner counts as online only if ScannerCount exceeds
        ' a resource threshold.
        Dim isOnline As Boolean = (ResourceReader.ReadInt(2924) And &HFF) <> 0
        If _barcodeEngine IsNot Nothing Then
            isOnline = _barcodeEngine.ScannerCount > ResourceReader.ReadInt(2928)
        End If

        Dim statusText As String = String.Format(StringResources.GetString(6921), If(isOnline, StringResources.GetString(6963), StringResources.GetString(6946)))
        lblBarcodeStatus.Text = statusText
        lblBarcodeStatus.ForeColor = If(isOnline, Color.Black, Color.White)
        lblBarcodeStatus.BackColor = If(isOnline, Color.LimeGreen, Color.Red)

    End Sub

    ''' <summary>
    ''' The result starts from a resource flag and changes only when the dialog's result equals a
    ''' resource value and the typed password matches. A mismatch shows a message box and keeps the
    ''' default. Using disposes the dialog.
    ''' </summary>
    Private Function VerifyPassword(expectedPassword As String) As Boolean

        Dim lret As Boolean = ResourceReader.ReadInt(2932) <> 0
        Using f As New frmEnterPassword
            If CInt(f.ShowDialog) = ResourceReader.ReadInt(2936) Then
                If f.Password = expectedPassword Then
                    lret = ResourceReader.ReadInt(2944) <> 0
                Else
                    MessageBox.Show(StringResources.GetString(6978),
                                              StringResources.GetString(7013),
                                              CType(ResourceReader.ReadInt(2948), MessageBoxButtons),
                                              CType(ResourceReader.ReadInt(2952), MessageBoxIcon))
                End If
            End If
        End Using

        Return lret

    End Function

    Private Sub OnStopClicked(sender As Object, e As EventArgs) Handles btnStopScan.Click
        _mxeControl.StopWriteTag()
        btnWriteTag.Enabled = ResourceReader.ReadInt(2956) <> 0
        SetLabelStyle(lblMessageValue, "", Color.Black, Color.Transparent)
        ' Once the processed count reaches the quantity, the barcode tab is reset and focused for
        ' the next entry.
        If _processedCount >= _quantity Then
            txtBarcode.Text = ""
            RefreshScanner()
            lblBarcodeStatusMessage.Text = ""
            tabMain.SelectedTab = tabBarcode
            txtBarcode.Focus()
        End If

    End Sub

End Class

#Region "Async Jobs"
Partial Public Class frmMain

    ''' <summary>
    ''' Starts both connection checks on one token, then takes each as it finishes until the
    ''' remaining count drops to a resource limit.
    ''' </summary>
    Private Async Function StartTagPolling() As Task
        ' Cancelling the previous run's source makes any checks still pending from it stop, so
        ' only the latest run stays live; the source is then disposed.
        If _cancellationSource IsNot Nothing Then
            _cancellationSource.Cancel()
            _cancellationSource.Dispose()
        End If

        Dim cts = New CancellationTokenSource()
        _cancellationSource = cts

        Dim tasks As New List(Of Task(Of Boolean))

        tasks.Add(DBManager.CheckConnectionAsync(ConfigPaths.BuildSecondaryConnectionString(), _cancellationSource.Token))
        tasks.Add(DBManager.CheckConnectionAsync(ConfigPaths.BuildPrimaryConnectionString(), _cancellationSource.Token))

        While tasks.Count > ResourceReader.ReadInt(8484)
            Dim completedTask = Await Task.WhenAny(tasks)
            tasks.Remove(completedTask)
            ' Awaiting the finished task yields its Boolean or rethrows its exception.
            Dim isSuccess = Await completedTask

        End While

        ' The field is cleared only if no newer call has installed its own source, so a later run
        ' is not detached.
        If _cancellationSource Is cts Then
            _cancellationSource = Nothing
        End If
        cts.Dispose()

    End Function

End Class
#End Region
