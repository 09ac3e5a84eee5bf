' Runs the main window's lifetime and its recode tab. OnLoad sets up logging and a FormValidator
' for each tab, then builds the shift manager, tag manager, badge reader, database manager, core
' client and RFID control, wiring their events before starting them, and finally opens in recode
' mode. OnClosing refuses to close while m_runMode is not Idle, and OnClosed shuts the devices and
' the core client down. On the recode tab, the validators look up item numbers through the core
' client. StartRecode turns the new item, quantity and reason code into shared state
' (m_requestedCount, m_completedCount, m_reasonCode) and hands the first tag to the RFID control
' through RecodeNextTag.
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro
Imports RenleTro.Logger
Imports RenleTro.Windows.Forms
Imports RenleTro.RFID.ThingMagic

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Form Events "


    ''' <summary>
    ''' The order matters: every validator is created before InitializeReasonCodeUI runs, because
    ''' that method calls RemoveControl and AddNotBlank on all five of them. Event handlers for each
    ''' device are attached before its Start call.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)


        tsslVersion.Text = String.Format("v{0}", My.Application.Info.Version.ToString)

        pnlLogIn.BringToFront()


        RestoreWindowState()

        'Setup the application logger
        AppLogger.Clear()
        chkFIUnRecode.Visible = False
        ' Verbose configuration gives a Debug-level file logger; otherwise it is
        ' Information-level. Clear above leaves only this one logger in AppLogger.
        If App.Configuration.VerboseLoggingEnabled Then
            AppLogger.Add(New FileLogger(LogLevel.Debug))
        Else
            AppLogger.Add(New FileLogger(LogLevel.Information))
        End If

        AppLogger.LogMsgUncond(LogLevel.Debug, "{0} v{1} has started", New Object() {My.Application.Info.Title, My.Application.Info.Version.ToString})
        AppLogger.LogMsgUncond(LogLevel.Debug, "Logging Level: {0}", New Object() {If(App.Configuration.VerboseLoggingEnabled = True, "Verbose", "Normal")})

        ' The warning label follows the saved duplicate-tag state from configuration.
        lblTagInitDisabled.Visible = App.Configuration.InDuplicateTagDisableState

        'Build the Validators
        'Tag Initialization Tab
        m_initValidator = New FormValidator
        AddHandler m_initValidator.ControlValidated, AddressOf InitFields_OnControlValidating
        m_initValidator.AddCustom(Me.txtItemNumber, Nothing, AddressOf ValidateItemNum, True)
        m_initValidator.AddCustomRegEx(Me.txtComment, Nothing, "[a-zA-Z0-9_-]*[\s]*\S+[a-zA-Z0-9_-]+", False)
        m_initValidator.AddInteger(Me.txtQuantity, 0, 1, 9999, False, False)
        'Recode Tag Tab
        m_recodeValidator = New FormValidator
        ' Each recode-field validation ends in mRecodeValidator_ControlValidated, which decides
        ' whether the recode Start/Stop button is enabled.
        AddHandler m_recodeValidator.ControlValidated, AddressOf mRecodeValidator_ControlValidated

        ' A successful check of the current item number revalidates the new item number field.
        ' That second check looks up a painted-item record keyed on both numbers.
        m_recodeValidator.AddCustom(Me.txtRecodeCurrentItemNumber, Nothing, AddressOf ValidateRecodeFromItemNum, True)
        m_recodeValidator.AddCustom(Me.txtRecodeNewItemNumber, Nothing, AddressOf ValidateRecodeItemNum, True)
        m_recodeValidator.AddInteger(Me.txtRecodeQty, 0, 1, 9999, False, False)
        'Paint Recode Tab
        m_paintRecodeValidator = New FormValidator
        ' Paint-tab validation results go to UpdateStartProductionEnabled.
        AddHandler m_paintRecodeValidator.ControlValidated, AddressOf UpdateStartProductionEnabled

        m_paintRecodeValidator.AddNotBlank(Me.cmbPaintColorCode, Nothing)
        m_paintRecodeValidator.AddInteger(Me.txtPaintQty, 0, 1, 9999, False, False)

        'Repair Recode Tab
        m_repairValidator = New FormValidator
        ' No fields are added to the repair and kill validators here; only InitializeReasonCodeUI
        ' may give them their reason-code combo boxes.
        AddHandler m_repairValidator.ControlValidated, AddressOf RFTestValidator_ControlValidatedChanged

        m_killValidator = New FormValidator
        AddHandler m_killValidator.ControlValidated, AddressOf KillValidator_ControlValidatedChanged
        'Rewrite Validation tab Construction
        m_bayTagValidator = New FormValidator

        AddHandler m_bayTagValidator.ControlValidated, AddressOf UpdateBayWriteTagButton
        ' The bay number must satisfy CALVENEXBay.CALVENEXBayTagPattern; its result drives
        ' UpdateBayWriteTagButton.
        m_bayTagValidator.AddCustomRegEx(Me.txtBayNumber, Nothing, CALVENEXBay.CALVENEXBayTagPattern, False)


        m_rewriteValidator = New FormValidator
        AddHandler m_rewriteValidator.ControlValidated, AddressOf RewriteTagValidator_OnControlValidating
        m_rewriteValidator.AddCustom(Me.txtRWCurrentItemNumber, Nothing, AddressOf ValidateRewriteFromItemNum, True)
        m_rewriteValidator.AddCustom(Me.txtRWItemNumber, Nothing, AddressOf ValidateRewriteItemNum, True)
        m_rewriteValidator.AddInteger(Me.txtRWQuantity, 1, 1, 9999, False, False)

        ' Reason-code combos are attached only after every validator above exists.
        ' InitializeReasonCodeUI removes each combo before adding it, so calling it again does not
        ' register a combo twice.
        InitializeReasonCodeUI()

#Region " Clear All Status Fields "
        ' Design-time placeholder text is cleared from every status label so nothing stale shows
        ' before the first operation.
        Me.lblUser.Text = Nothing

        Me.lblNextTagIdValue.Text = Nothing
        Me.lblCountStatus.Text = Nothing
        Me.lblLastTagIdValue.Text = Nothing
        Me.lblResultValue.Text = Nothing
        Me.lblMessageValue.Text = Nothing

        Me.lblInitItemNumDescription.Text = Nothing

        Me.lblRecodeCountStatus.Text = Nothing
        Me.lblRecodeMessage.Text = Nothing
        Me.lblRecodeResult.Text = Nothing
        Me.lblRecodeCurrentItemNumDescription.Text = Nothing
        Me.lblRecodeNewItemNumDescription.Text = Nothing

        Me.lsvRecodeRecords.Items.Clear()

        Me.lblKillLastTagId.Text = Nothing
        Me.lblKillMessage.Text = Nothing
        Me.lblKillResult.Text = Nothing
        Me.lblKillTagId.Text = Nothing

        Me.lblPaintCountStatus.Text = Nothing
        Me.lblPaintShiftCount.Text = Nothing

        Me.lblBayResult.Text = Nothing
#End Region

        InitializeReasonCodeUI()
        LoadReasonCodes()
        LoadPaintColorCodes()

        'Initialize the Run Mode
        m_runMode = RunModes.Idle

        'Initialize the shift manager
        m_shiftManager = New ShiftManager(App.Configuration.Shift1StartTime, App.Configuration.Shift2StartTime, App.Configuration.Shift3StartTime)
        ' Shift changes are reported to HandleShiftChangeEvent. The same shift manager is given to
        ' the tag manager created next.
        AddHandler m_shiftManager.OnShiftChange, AddressOf HandleShiftChangeEvent

        'Initialize the Tag Manager
        m_tagManager = New TagManager(m_shiftManager)

        'Start the INV Color update Timer
        tmrInventoryColorUpdate.Enabled = False
        ' The interval is 1000 ms, but the timer is left disabled here.
        tmrInventoryColorUpdate.Interval = 1000

        'Initialize the Badge Reader
        InitializeBadgeReader()

        'Initialize the Database Manager
        m_dbManager = New DBManager(Globals.GetSQLConnectionString(App.Configuration.SQLCabineTRACKInitialCatalog))

        'Initialize the Core Client Control
        m_coreClient = New CoreClientControl(App.Configuration.HostIPAdrs, App.Configuration.HostPort, Globals.GetSQLConnectionString(App.Configuration.SQLSnapshotInitialCatalog))
        ' All four core client handlers are attached before Start so no early event is missed.
        ' Right after starting, the station status is sent with all three flags False; OnClosed
        ' sends the same before shutdown.
        AddHandler m_coreClient.ConnectionStatusChanged, AddressOf HandleConnectionStatusChanged
        AddHandler m_coreClient.TagObservationSent, AddressOf client_TagObservationSent
        AddHandler m_coreClient.TagObservationStored, AddressOf client_TagObservationStored
        AddHandler m_coreClient.DuplicateTagProduced, AddressOf HandleDuplicateTagProduced
        m_coreClient.Start()
        m_coreClient.SetStationStatus(False, False, False)

        'Initialize the RFID Control

        m_rfidControl = New M5eControl
        ' The RFID control's events feed the tag read, write, kill, recode and rewrite handlers.
        ' The grid DataError handler is attached in this block as well.
        AddHandler m_rfidControl.ConnectionStatusChanged, AddressOf M5ETagReader_ConnectionStatusChanged
        AddHandler m_rfidControl.ReaderInformationChange, AddressOf M5ETagReader_ReaderInformationChange
        AddHandler m_rfidControl.StatusChange, AddressOf M5ETagReader_CtrlStateChanged
        AddHandler m_rfidControl.RFIDProcessTimeout, AddressOf M5ETagReader_RFIDProcessTimeout
        AddHandler m_rfidControl.RFIDTagsRead, AddressOf M5ETagReader_RFIDTagsRead
        AddHandler m_rfidControl.TagWriteResponse, AddressOf M5ETagReader_TagWriteResponse
        AddHandler m_rfidControl.KillTagResponse, AddressOf M5ETagReader_KillTagResponse
        AddHandler Me.dgvTags.DataError, AddressOf dgvTags_DataError
        AddHandler m_rfidControl.RecodeResponse, AddressOf M5ETagReader_RecodeResponse
        AddHandler m_rfidControl.RewriteResponse, AddressOf M5ETagReader_RewriteResponse
        AddHandler m_rfidControl.RFIDTagRead, AddressOf M5ETagReader_RFIDTagRead
        AddHandler m_rfidControl.FinishAction, AddressOf M5ETagReader_FinishActivity

        ' One configuration value serves as either a COM port or a reader serial number. A value
        ' such as "COM3" matches the pattern and is set as ComPort; any text without "COM"
        ' followed by a digit is set as SerialNumber.
        If System.Text.RegularExpressions.Regex.IsMatch(App.Configuration.RG900_SerialNumber, "COM(\d\d|\d|\d)") Then
            m_rfidControl.ComPort = App.Configuration.RG900_SerialNumber
        Else
            m_rfidControl.SerialNumber = App.Configuration.RG900_SerialNumber
        End If

        ' Antenna and transmit power are set before Start so the reader is configured when it
        ' starts.
        m_rfidControl.Antenna = App.Configuration.RG900_Antenna
        m_rfidControl.TxPower = App.Configuration.RG900_TxPower_dBm
        m_rfidControl.Start()

        ' The paint shift date, shift number and shift count are restored from the values last
        ' saved in configuration.
        dtPaintDate = App.Configuration.LastPaintStartShiftDateTime
        shiftNum = App.Configuration.LastPaintShiftNum
        shiftPaintCount = App.Configuration.LastPaintShiftCount

        ' The form always opens in recode mode, selected through its menu button.
        SetRunMode(Me.btnMenuRecodeTag)

    End Sub

    ''' <summary>
    ''' The base handler runs first; the Cancel flag is then forced to True whenever a run mode is
    ''' active. Only TagInitialization is reported as "INITIALIZING"; every other active mode,
    ''' including RecodeTags, is reported as "READING".
    ''' </summary>
    Protected Overrides Sub OnClosing(e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)

        ''If the application is in any Run Mode then warn the user and keep them from closing the form
        If Me.m_runMode <> RunModes.Idle Then

            Dim activity As String = If(Me.m_runMode = RunModes.TagInitialization, "INITIALIZING", "READING")

            MessageBox.Show(String.Format("TAGS ARE STILL BEING {0}!", activity), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)

            ' The menu button matching the active mode is passed back to SetRunMode. Modes with no
            ' case here, such as ReadTagForItemNumber, make no call, but the close is still
            ' cancelled.
            Select Case Me.m_runMode
                Case RunModes.TagInitialization
                    SetRunMode(Me.btnMenuInitTag)
                Case RunModes.ReadTags
                    SetRunMode(Me.btnMenuReadTag)
                Case RunModes.RecodeTags
                    SetRunMode(Me.btnMenuRecodeTag)
                Case RunModes.KillTags
                    SetRunMode(Me.btnMenuKillTag)
                Case RunModes.RepairFinishTags
                    SetRunMode(Me.btnMenuRepairTag)
                Case RunModes.PaintRecodeTag
                    SetRunMode(Me.btnMenuPaintedRecode)
                Case RunModes.Idle

            End Select

            'Cancel the close, setting e.Cancel to true
            e.Cancel = True

            'exit the function
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Teardown order: badge reader, then RFID control, then core client, and the window state is
    ''' saved last.
    ''' </summary>
    Protected Overrides Sub OnClosed(e As System.EventArgs)
        MyBase.OnClosed(e)

        'Shutdown the Badge Reader
        ShutdownBadgeReader()

        'Stop the RFID Control
        If m_rfidControl IsNot Nothing Then m_rfidControl.Shutdown()

        'Stop Core Client 
        If m_coreClient IsNot Nothing Then

            m_coreClient.SetStationStatus(False, False, False)

            ' Observation handlers are detached before ShutdownWithWait(1000), so no observation
            ' callbacks reach the form during shutdown. The connection-status and duplicate-tag
            ' handlers stay attached until after the wait.
            RemoveHandler m_coreClient.TagObservationSent, AddressOf client_TagObservationSent
            RemoveHandler m_coreClient.TagObservationStored, AddressOf client_TagObservationStored
            m_coreClient.ShutdownWithWait(1000)
            RemoveHandler m_coreClient.ConnectionStatusChanged, AddressOf HandleConnectionStatusChanged
            RemoveHandler m_coreClient.DuplicateTagProduced, AddressOf HandleDuplicateTagProduced
        End If

        SaveWindowState()

    End Sub

#End Region

#Region " Mode Events "

    ''' <summary>
    ''' Selecting the initialization tab always clears its item number, description and quantity.
    ''' The Return skips the employee-tab check.
    ''' </summary>
    Private Sub tbcModes_Selected(sender As Object, e As TabControlEventArgs) Handles tbcModes.Selected
        If e.TabPage Is tbpTagInitializing Then
            txtItemNumber.Text = Nothing
            lblInitItemNumDescription.Text = Nothing
            txtQuantity.Text = Nothing
            Return
        End If

        ' Only runs when a badge reader was created; InitializeBadgeReader leaves m_badgeReader
        ' Nothing when no port is configured.
        If e.TabPage Is tbpEmployeeTag AndAlso m_badgeReader IsNot Nothing Then
            lblEmployeeInfo.Text = String.Format("", m_badgeReader.CurrentUser.BadgeNumber, m_badgeReader.CurrentUser.EmployeeName)
        End If
    End Sub

#Region " Recode Tag Tab "

    ''' <summary>
    ''' m_newItem is set only by ValidateRecodeItemNum's lookup, so the warning check runs only
    ''' after a new item number has been found.
    ''' </summary>
    Private Sub txtRecodeNewItemNumber_Leave(sender As Object, e As System.EventArgs) Handles txtRecodeNewItemNumber.Leave
        If m_newItem IsNot Nothing Then
            CheckItemWarning(m_newItem)
        End If
    End Sub

    ''' <summary>
    ''' One button toggles the mode: Idle starts a recode, and RecodeTags stops it without clearing
    ''' fields. Any other mode, or a disconnected reader, makes the click do nothing.
    ''' </summary>
    Private Sub btnRecodeStartStop_Click(sender As Object, e As System.EventArgs) Handles btnRecodeStartStop.Click
        If AllowReadWrite Then
            Select Case m_runMode
                Case RunModes.Idle
                    StartRecode()
                Case RunModes.RecodeTags
                    StopRecode(False)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Toggles a single-tag read that fills in the current item number. It is ignored unless the
    ''' reader is connected and the mode is Idle or ReadTagForItemNumber.
    ''' </summary>
    Private Sub btnRecodeRead_Click(sender As Object, e As System.EventArgs) Handles btnRecodeRead.Click
        If AllowReadWrite Then
            Select Case m_runMode
                Case RunModes.Idle
                    StartReadTagForItemNumber()
                Case RunModes.ReadTagForItemNumber
                    StopReadTagForItemNumber()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Custom check for the current item number. The description is cleared first so a failed check
    ''' never leaves an old description showing. Text matching ITEMNUMBER_CALVENEX_REGEX loses its
    ''' first two characters, is written back with the caret at the end, and the rest must match
    ''' ITEMNUMBER_REGEX. The number is valid only if the core client finds an item base for it.
    ''' </summary>
    Protected Function ValidateRecodeFromItemNum(Ctrl As Control) As Boolean
        lblRecodeCurrentItemNumDescription.Text = Nothing

        If String.IsNullOrEmpty(Ctrl.Text) Then
            Return False
        End If

        Dim itemNumber As String = Ctrl.Text.Trim()
        Dim itemBase As RFIDItemBaseRecord = Nothing

        If System.Text.RegularExpressions.Regex.IsMatch(itemNumber, ITEMNUMBER_CALVENEX_REGEX) Then
            itemNumber = itemNumber.Substring(2)
            Ctrl.Text = itemNumber
            DirectCast(Ctrl, TextBox).SelectionStart = Ctrl.Text.Length
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(itemNumber, ITEMNUMBER_REGEX) Then
            If m_coreClient.LookupItemBase(itemNumber, itemBase, False, Date.MinValue) Then
                lblRecodeCurrentItemNumDescription.Text = itemBase.Description
                m_recodeValidator.ReValidateControl(txtRecodeNewItemNumber)
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Custom check for the new item number. An empty box fails before the guard. The Static
    ''' isValidating flag returns False for any nested call made while a check is running, such as
    ''' one raised by writing Ctrl.Text below.
    ''' </summary>
    Protected Function ValidateRecodeItemNum(Ctrl As Control) As Boolean
        Static isValidating As Boolean = False

        lblRecodeNewItemNumDescription.Text = Nothing

        If String.IsNullOrEmpty(Ctrl.Text) Then
            Return False
        End If

        Dim result As Boolean = False

        'Keep the validation from running again while it is already running
        If isValidating Then
            Return result
        End If

        isValidating = True
        ' Cleared so the Leave warning does not use an item from an earlier entry. When the item
        ' base is found but the painted lookup fails, m_newItem still holds that found item.
        m_newItem = Nothing

        Dim itemNumber As String = Ctrl.Text.Trim()
        ' Trimmed text is written back so the box shows exactly the number that was checked.
        Ctrl.Text = itemNumber

        If System.Text.RegularExpressions.Regex.IsMatch(itemNumber, ITEMNUMBER_CALVENEX_REGEX) Then
            itemNumber = itemNumber.Substring(2)
            Ctrl.Text = itemNumber
            DirectCast(Ctrl, TextBox).SelectionStart = Ctrl.Text.Length
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(itemNumber, ITEMNUMBER_REGEX) Then
            If m_coreClient.LookupItemBase(itemNumber, m_newItem, False, Date.MinValue) Then
                lblRecodeNewItemNumDescription.Text = m_newItem.Description

                Dim paintedItem As PaintedItemRecord = Nothing
                ' Passes the current item box's text as its own validator left it, with any
                ' two-character prefix already removed. The new item is valid only if both the
                ' item base and this painted-item record are found.
                If m_coreClient.LookupPaintedItemRecord(txtRecodeCurrentItemNumber.Text, itemNumber, paintedItem, False, Date.MinValue) Then
                    result = True
                Else
                    result = False
                End If
            Else
                result = False
            End If
        Else
            result = False
        End If

        isValidating = False
        Return result
    End Function

    ''' <summary>
    ''' Recoding can start only while the reader is connected and every control in the recode
    ''' validator is valid.
    ''' </summary>
    Protected Sub mRecodeValidator_ControlValidated(ctrl As Control, IsValid As Boolean)
        btnRecodeStartStop.Enabled = AllowReadWrite AndAlso m_recodeValidator.AllControlsAreValid()
    End Sub

#End Region

#End Region

#Region " Methods "

    ''' <summary>
    ''' Any running reader is shut down first, so its handlers are never attached twice. A blank
    ''' port setting leaves m_badgeReader Nothing. For USB readers, "AUTO" uses the timeout-only
    ''' constructor; otherwise the port text goes through CUInt, so "3" becomes 3 and text that is
    ''' not a whole number makes CUInt throw. Non-USB readers get the port string as is.
    ''' </summary>
    Private Sub InitializeBadgeReader()

        'Make sure that the badge reader is shut down
        If m_badgeReader IsNot Nothing Then
            ShutdownBadgeReader()
        End If

        'Make sure we have a valid badge reader com port setup
        'before trying to start it
        If Not String.IsNullOrWhiteSpace(App.Configuration.BadgeReaderComPort) Then
            If App.Configuration.BadgeReaderIsUSB Then
                If App.Configuration.BadgeReaderComPort = "AUTO" Then
                    m_badgeReader = New BadgeControl(App.Configuration.InactivityTimeout)
                Else
                    m_badgeReader = New BadgeControl(CUInt(App.Configuration.BadgeReaderComPort), App.Configuration.InactivityTimeout)
                End If
            Else
                m_badgeReader = New BadgeControl(App.Configuration.BadgeReaderComPort, App.Configuration.InactivityTimeout)
            End If

            AddHandler m_badgeReader.RxBarcode, AddressOf m_badgecontrol_RxBarcode_ScannedCode
            AddHandler m_badgeReader.Inactivity, AddressOf HandleInactivity
            m_badgeReader.Start()

        End If

    End Sub

    ''' <summary>
    ''' Waits up to 5000 ms for shutdown, then detaches the handlers and clears the field so later
    ''' Nothing checks see no reader.
    ''' </summary>
    Private Sub ShutdownBadgeReader()
        If m_badgeReader IsNot Nothing Then
            m_badgeReader.ShutdownWithWait(5000)
            RemoveHandler m_badgeReader.RxBarcode, AddressOf m_badgecontrol_RxBarcode_ScannedCode
            RemoveHandler m_badgeReader.Inactivity, AddressOf HandleInactivity
            m_badgeReader = Nothing
        End If
    End Sub

#Region " Dual Run Mode Methods "

    ''' <summary>
    ''' Each reason-code combo is always removed first and then re-added only when
    ''' RecodeReasonRequired is set. Turning that setting off therefore leaves the combos optional
    ''' in all five validators.
    ''' </summary>
    Private Sub InitializeReasonCodeUI()

        m_initValidator.RemoveControl(Me.cbInitReasonCode)
        m_recodeValidator.RemoveControl(Me.cbRecodeReasonCode)
        m_paintRecodeValidator.RemoveControl(Me.cbPaintReasonCode)
        m_repairValidator.RemoveControl(Me.cbRepairReasonCode)
        m_killValidator.RemoveControl(Me.cbKillReasonCode)
        If App.Configuration.RecodeReasonRequired Then
            m_initValidator.AddNotBlank(Me.cbInitReasonCode, Nothing)
            m_recodeValidator.AddNotBlank(Me.cbRecodeReasonCode, Nothing)
            m_paintRecodeValidator.AddNotBlank(Me.cbPaintReasonCode, Nothing)
            m_repairValidator.AddNotBlank(Me.cbRepairReasonCode, Nothing)
            m_killValidator.AddNotBlank(Me.cbKillReasonCode, Nothing)
        End If
    End Sub
#End Region

#Region " Recode Tag Methods "

    ''' <summary>
    ''' Every enabled criterion compares an item field with its configured text, ignoring case. The
    ''' comparison result must equal that criterion's Logic flag: True requires equal text, False
    ''' requires different text. The warning appears only when all enabled criteria hold and at
    ''' least one is enabled. Example: with only SubType1 enabled, criteria "X", Logic False and
    ''' item SubType1 "x", the texts are equal, True does not equal False, isMatch becomes False,
    ''' and no warning is shown.
    ''' </summary>
    Private Sub CheckItemWarning(itemBase As RFIDItemBaseRecord)
        Dim isMatch As Boolean = True
        Dim criteriaCount As Integer = 0

        If App.Configuration.CW_InsertCharacteristicEnabled Then
            criteriaCount += 1
            If (itemBase.InsertCharacteristic.ToUpper() = App.Configuration.CW_InsertCharacteristicCriteria.ToUpper()) = App.Configuration.CW_InsertCharacteristicLogic Then
                isMatch = isMatch And True
            Else
                isMatch = isMatch And False
            End If
        End If

        If App.Configuration.CW_SubType1Enabled Then
            criteriaCount += 1
            If (itemBase.SubType1.ToUpper() = App.Configuration.CW_SubType1Criteria.ToUpper()) = App.Configuration.CW_SubType1Logic Then
                isMatch = isMatch And True
            Else
                isMatch = isMatch And False
            End If
        End If

        If App.Configuration.CW_SubType2Enabled Then
            criteriaCount += 1
            If (itemBase.SubType2.ToUpper() = App.Configuration.CW_SubType2Criteria.ToUpper()) = App.Configuration.CW_SubType2Logic Then
                isMatch = isMatch And True
            Else
                isMatch = isMatch And False
            End If
        End If

        If App.Configuration.CW_ProductGroupEnabled Then
            criteriaCount += 1
            If (itemBase.ProductGroup.ToUpper() = App.Configuration.CW_ProductGroupCriteria.ToUpper()) = App.Configuration.CW_ProductGroupLogic Then
                isMatch = isMatch And True
            Else
                isMatch = isMatch And False
            End If
        End If

        If isMatch AndAlso criteriaCount > 0 Then
            BigMessageBox.Show(App.Configuration.CW_WarningMessage, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Clears the current item fields, switches mode, then asks the reader for one read with 1000
    ''' passed to ReadTag. The result comes back through the RFID control's events wired in OnLoad.
    ''' </summary>
    Private Sub StartReadTagForItemNumber()
        If m_runMode = RunModes.Idle Then
            txtRecodeCurrentItemNumber.Text = Nothing
            lblRecodeCurrentItemNumDescription.Text = Nothing
            SetRunMode(RunModes.ReadTagForItemNumber)
            m_rfidControl.ReadTag(1000)
        End If
    End Sub

    ''' <summary>
    ''' Also ends ReadTagForRewrite, so one stop routine serves both read-for-item modes.
    ''' </summary>
    Private Sub StopReadTagForItemNumber()
        If m_runMode = RunModes.ReadTagForItemNumber OrElse m_runMode = RunModes.ReadTagForRewrite Then
            SetRunMode(RunModes.Idle)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless Idle. A failed process-code lookup or an unparsable quantity sets an
    ''' empty message and returns with the mode still Idle. A quantity below 1 returns silently. The
    ''' tag manager's item number and process code are set before the quantity is checked, so they
    ''' stay changed even when the start is refused.
    ''' </summary>
    Private Sub StartRecode()
        Dim processCode As Byte

        If m_runMode = RunModes.Idle Then
            If Not m_coreClient.LookupProcessCodeFromItemBase(txtRecodeNewItemNumber.Text, processCode, False, Date.MinValue) Then
                lblRecodeMessage.Text = ""
                Return
            End If

            m_tagManager.ItemNumber = txtRecodeNewItemNumber.Text
            m_tagManager.ProcessCode = processCode

            If Not Integer.TryParse(txtRecodeQty.Text.Trim(), m_requestedCount) Then
                lblRecodeMessage.Text = ""
                Return
            End If

            If m_requestedCount >= 1 Then
                m_completedCount = 0

                ' With no reason code selected, m_reasonCode is Nothing.
                If cbRecodeReasonCode.SelectedIndex > -1 Then
                    m_reasonCode = DirectCast(cbRecodeReasonCode.SelectedItem, Globals.CodeInfo).Code
                Else
                    m_reasonCode = Nothing
                End If

                ' The config panel is locked before the mode changes, and the count label is
                ' refreshed after m_completedCount is reset to zero.
                pnlRecodeConfig.Enabled = False
                SetRunMode(RunModes.RecodeTags)
                UpdateCountStatusLbl(lblRecodeCountStatus)
                lblRecodeMessage.Text = Nothing
                lsvRecodeRecords.Items.Clear()

                ' The first tag comes from PeekNextTag and is paired with the current item number
                ' typed by the user.
                RecodeNextTag(txtRecodeCurrentItemNumber.Text, m_tagManager.PeekNextTag())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only in RecodeTags. It waits up to 1500 ms for the write to stop before returning to
    ''' Idle. The Start/Stop button passes False, so the fields are kept for another run.
    ''' </summary>
    Private Sub StopRecode(clearFields As Boolean)
        If m_runMode = RunModes.RecodeTags Then
            pnlRecodeConfig.Enabled = True
            m_rfidControl.StopWriteTagWithWait(1500)
            SetRunMode(RunModes.Idle)

            If clearFields Then
                txtRecodeCurrentItemNumber.Text = Nothing
                lblRecodeCurrentItemNumDescription.Text = Nothing
                txtRecodeNewItemNumber.Text = Nothing
                lblRecodeNewItemNumDescription.Text = Nothing
                txtRecodeQty.Text = ""
            End If

            txtRecodeCurrentItemNumber.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Write controls are enabled before the recode starts. The whole m_requestedCount goes to the
    ''' RFID control in one StartRecodeTag call, together with the tag's item number and process
    ''' code.
    ''' </summary>
    Private Sub RecodeNextTag(currentItemNumber As String, tag As IAWCTag)
        SetEnableWriteTag(True)
        ' The tag being written is kept in m_currentTag before the recode starts.
        m_currentTag = tag
        m_rfidControl.StartRecodeTag(currentItemNumber, tag.ItemNumber, tag.ProcCode, m_requestedCount)
    End Sub

#End Region

#Region " Dual Run Mode Properties"

    ''' <summary>
    ''' False until the RFID control exists; after that it follows the control's connection state.
    ''' </summary>
    Private ReadOnly Property AllowReadWrite() As Boolean
        Get
            Return If(m_rfidControl Is Nothing, False, m_rfidControl.IsConnected)
        End Get
    End Property


#End Region

#End Region
End Class
