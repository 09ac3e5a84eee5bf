Imports System.Text.RegularExpressions
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.Logger
Imports RenleTro.CabineTRACK
Imports RenleTro.Windows.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Open the options dialog
    ''' </summary>
    Private Sub mnuOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions.Click

        ' Opening Options needs the first installed resource code; if that check fails, nothing is
        ' read, shown or changed.
        If Not CheckPassword(App.Configuration.InstalledResourceCode) Then
            Return
        End If

        ' CBool(m_runMode) is True for every mode except Idle, because Idle is the first enum
        ' member and so has the value 0.
        Using frm As frmOptions = New frmOptions(m_rfidControl, CBool(m_runMode))
            ' These settings are captured before the dialog opens. After ShowDialog returns, the
            ' blocks below compare them with App.Configuration to see what the dialog changed, and
            ' rebuild only the parts that depend on those values.
            Dim currentMfrCode As Byte = App.Configuration.CALVENEX96_MfrCode
            Dim currentPlantCode As Byte = App.Configuration.CALVENEX96_PlantCode
            Dim currentStationId As Byte = App.Configuration.CALVENEX96_StationId
            Dim currentFilterValue As Byte = App.Configuration.CALVENEX96_FilterValue
            Dim currentShift1StartTime = App.Configuration.Shift1StartTime
            Dim currentShift2StartTime = App.Configuration.Shift2StartTime
            Dim currentShift3StartTime = App.Configuration.Shift3StartTime
            Dim currentVerboseLoggingEnabled As Boolean = App.Configuration.VerboseLoggingEnabled

            ' The user is captured here because InitializeBadgeReader below may replace
            ' m_badgeReader. That user is then logged back in on whatever reader is current.
            Dim loggedInUser As CALVENEXUser = If(m_badgeReader Is Nothing, Nothing, m_badgeReader.CurrentUser) ' no badge reader until Options sets one
            Dim oldHostIPAdrs As String = App.Configuration.HostIPAdrs

            LogIfShiftStaffingSet()
            frm.ShowDialog()

            ' Logging is rebuilt only when the verbose flag actually changed. Clear drops every
            ' existing logger, and a single FileLogger is added at DEBUG when verbose is on or at
            ' WARN when it is off.
            If (currentVerboseLoggingEnabled <> App.Configuration.VerboseLoggingEnabled) Then
                AppLogger.Clear()
                If App.Configuration.VerboseLoggingEnabled Then
                    AppLogger.Add(New FileLogger(LogLevel.DEBUG))
                Else
                    AppLogger.Add(New FileLogger(LogLevel.WARN))
                End If
                AppLogger.LogMsgUncond(LogLevel.DEBUG, "Admin changed Verbose Logging to {0}",
                                       If(App.Configuration.VerboseLoggingEnabled, "Enabled", "Disabled"))
            End If

            ' Only a change of host IP address restarts the core client; a new port or catalog
            ' with the same address is picked up only at a later restart.
            If (App.Configuration.HostIPAdrs <> oldHostIPAdrs) Then
                m_coreClient.Restart(App.Configuration.HostIPAdrs, App.Configuration.HostPort,
                                     Globals.GetSQLConnectionString(App.Configuration.SQLSnapshotInitialCatalog))
            End If

            ' If any of the three shift start times changed, a new ShiftManager is built and its
            ' OnShiftChange handler is attached. The TagManager is rebuilt as well, because it is
            ' constructed around the shift manager. If only the filter value changed, the
            ' TagManager is rebuilt around the existing shift manager. For example, changing just
            ' the filter from 1 to 2 takes the ElseIf branch.
            If App.Configuration.Shift1StartTime <> currentShift1StartTime OrElse
                App.Configuration.Shift2StartTime <> currentShift2StartTime OrElse
                App.Configuration.Shift3StartTime <> currentShift3StartTime Then
                m_shiftManager = New ShiftManager(App.Configuration.Shift1StartTime, App.Configuration.Shift2StartTime,
                                                  App.Configuration.Shift3StartTime)
                AddHandler m_shiftManager.OnShiftChange, AddressOf HandleShiftChangeEvent
                UpdateShiftDisplay()
                m_tagManager = New TagManager(m_shiftManager)
            ElseIf App.Configuration.CALVENEX96_FilterValue <> currentFilterValue Then
                m_tagManager = New TagManager(m_shiftManager)
            End If

            ' A running reader is shut down when reading and writing are no longer allowed, or
            ' when the configured serial number no longer matches the connected reader. It is then
            ' restarted by the block below.
            If m_rfidControl.IsRunning Then
                If (Not AllowReadWrite()) OrElse
                    m_rfidControl.SerialNumber <> App.Configuration.RG900_SerialNumber Then
                    m_rfidControl.ShutdownWithWait(-1)
                End If
            End If

            ' This runs whenever the reader is stopped at this point, including right after the
            ' shutdown above. A value such as "COM3" matches the pattern and is used as a COM
            ' port; anything else is taken as a serial number. The pattern is not anchored, so any
            ' text containing "COM" followed by digits also counts as a port.
            If Not m_rfidControl.IsRunning Then
                If Regex.IsMatch(App.Configuration.RG900_SerialNumber, "COM[0-9]+") Then
                    m_rfidControl.ComPort = App.Configuration.RG900_SerialNumber
                Else
                    m_rfidControl.SerialNumber = App.Configuration.RG900_SerialNumber
                End If
                m_rfidControl.Start()
            End If

            ' Transmit power is applied every time the dialog closes, even when it was not
            ' changed.
            m_rfidControl.TxPower = App.Configuration.RG900_TxPower_dBm
            UpdateReaderStatus()

            ' The user captured before the dialog is logged back in so that closing Options does
            ' not log out the operator.
            InitializeBadgeReader() ' the badge reader chosen in Options; the user stays logged in on it
            If m_badgeReader IsNot Nothing Then m_badgeReader.LogInUser(loggedInUser)
            PopupWarningIfRequired()

        End Using

    End Sub

    Private Sub LogInToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles LogInToolStripMenuItem.Click
        Using frmPassword As frmEnterPassword = New frmEnterPassword()
            Dim res As DialogResult = frmPassword.ShowDialog()

            If res = System.Windows.Forms.DialogResult.OK Then
                ' The entered password is hashed with EncryptStringMD5 and compared with the third
                ' installed resource code. On a match, HandleBadgeScan logs in a "Reset" user
                ' without asking the host. Any other input is treated as a badge number and looked
                ' up on the host.
                If (Security.EncryptStringMD5(frmPassword.Password) = App.Configuration.InstalledResourceCode3) Then
                    ' Found "reset" password
                    HandleBadgeScan("DONTCARE", True)
                Else
                    Dim success As Boolean = HandleBadgeScan(frmPassword.Password, False)

                    If Not success Then
                        MessageBox.Show("Unable to find user by password", "Invalid Password",
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End If
        End Using
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles mnuExit.Click
        Close()
    End Sub

    ''' <summary>
    ''' This overload sends an observation with no Code3 value.
    ''' </summary>
    Private Sub SendTagObservation(tagId As IAWCTag, obsType As TagObservation.ObservationType)
        SendTagObservation(Nothing, tagId, obsType)
    End Sub

    ''' <summary>
    ''' Builds an observation stamped with the local time, reader 1 and antenna 1, with no location
    ''' or defect code, and not marked as provider-based scrap. The overload below adds the
    ''' station-wide fields.
    ''' </summary>
    Private Sub SendTagObservation(code3 As String, tag As IAWCTag, obsType As TagObservation.ObservationType)
        Dim obs As TagObservation = New TagObservation()
        obs.Timestamp = DateTime.Now
        obs.Location = Nothing
        obs.ObsType = obsType
        obs.ReaderId = 1
        obs.Antenna = 1
        obs.TagId = tag
        obs.DefectCode = Nothing
        obs.ProviderBasedScrap = False
        obs.Code3 = code3
        SendTagObservation(obs)
    End Sub

    ''' <summary>
    ''' Station name, reason code, comment and badge number are read from the form's state at the
    ''' moment of sending. UserId stays unset when nobody is logged in.
    ''' </summary>
    Private Sub SendTagObservation(obs As TagObservation)
        obs.StationName = App.Configuration.StationName
        obs.LocationCode = m_reasonCode
        If m_badgeReader.CurrentUser IsNot Nothing Then
            obs.UserId = m_badgeReader.CurrentUser.BadgeNumber
        End If
        obs.Comment = m_comment
        m_coreClient.LogTagObservation(obs)
    End Sub


    ''' <summary>
    ''' Keeps a count of paint recodes for the current shift. Each of the three values is held both
    ''' in a form field and in the configuration, so the count survives a restart.
    ''' </summary>
    Private Sub LogPaintTag(ByVal bRecodeRequired As Boolean)

        Dim recodeStartDateTime As DateTime = dtPaintDate
        Dim recodeShiftNum As Integer = shiftNum
        Dim recodeCount As Integer = shiftPaintCount

        ' When the current time is past the shift recorded in dtPaintDate, the current shift's
        ' start and number replace the stored ones and the count restarts at 0. For example, a
        ' count of 7 from the previous shift becomes 0, and a call with True then makes it 1.
        ' Calls with False only roll the shift over and refresh the label.
        If IsPastCurrentShift(Now, recodeStartDateTime) Then
            m_shiftManager.GetCurrentStartShiftDateTimeAndShift(Now, recodeStartDateTime, recodeShiftNum)
            recodeCount = 0
        End If

        If bRecodeRequired Then recodeCount += 1

        lblPaintShiftCount.Text = recodeCount.ToString

        dtPaintDate = recodeStartDateTime
        App.Configuration.LastPaintStartShiftDateTime = dtPaintDate

        shiftNum = recodeShiftNum
        App.Configuration.LastPaintShiftNum = shiftNum

        shiftPaintCount = recodeCount
        App.Configuration.LastPaintShiftCount = shiftPaintCount

        ' The three updated values are written to the configuration in a single Write call.
        App.Configuration.Write()

    End Sub

    Private Sub UpdateShiftDisplay()
        tsslCurrentShift.Text = String.Format("Shift {0}: {1}", m_shiftManager.CurrentShiftNum.ToString,
                                              m_shiftManager.CurrentStartShiftDateTime)
    End Sub

    ''' <summary>
    ''' Only Recode and TagInitialization display the next tag; every other mode returns before any
    ''' label is touched. In Recode, no tag label or write button is assigned, so only the message
    ''' and the count are updated.
    ''' </summary>
    Private Sub UpdateUI()

        Dim lblTagDataDisp As Label = Nothing
        Dim lblMessageDisp As Label = Nothing
        Dim lblCountStatusDisp As Label = Nothing
        Dim writeTagButton As Button = Nothing

        Select Case m_runMode
            Case RunModes.ReadTags
                Return
            Case RunModes.RecodeTags
                lblMessageDisp = lblRecodeMessage
                lblCountStatusDisp = lblRecodeCountStatus
            Case RunModes.TagInitialization
                lblTagDataDisp = lblNextTagIdValue
                lblMessageDisp = lblMessageValue
                lblCountStatusDisp = lblCountStatus
                writeTagButton = btnWriteTag
            Case RunModes.Idle
                Return ' no run shows a next tag
            Case Else
                Return
        End Select

        Dim writeEnabled As Boolean = False

        Try
            ' If PeekNextTag throws, its message is shown in red and writeEnabled stays False. An
            ' empty list also leaves the write button disabled.
            Dim tag As IAWCTag = m_tagManager.PeekNextTag
            lblMessageDisp.Text = Nothing
            If tag IsNot Nothing Then
                Dim tagId As String = tag.GetTagUriString
                If lblTagDataDisp IsNot Nothing Then lblTagDataDisp.Text = tagId
                writeEnabled = True
            Else
                lblMessageDisp.Text = "Empty list"
            End If
            lblMessageDisp.ForeColor = Color.Black
        Catch ex As Exception
            lblMessageDisp.Text = ex.Message
            lblMessageDisp.ForeColor = Color.Red
        End Try

        ' The count label is refreshed even when the next-tag lookup failed.
        UpdateCountStatusLbl(lblCountStatusDisp)

        If writeTagButton IsNot Nothing Then
            writeTagButton.Enabled = writeEnabled
        End If

    End Sub

    ''' <summary>
    ''' For example, with 10 requested: 4 completed shows "Recode 4 of 10, 6 remain", and 10 or more
    ''' completed shows "Recoded 10 of 10". A requested count of 0 means there is no target, so it
    ''' shows "Recoded 4".
    ''' </summary>
    Private Sub UpdateCountStatusLbl(ByVal lbl As Label)

        If m_requestedCount > 0 Then
            If m_completedCount < m_requestedCount Then
                lbl.Text = String.Format("Recode {0} of {1}, {2} remain", m_completedCount, m_requestedCount,
                                         m_requestedCount - m_completedCount)
            Else
                lbl.Text = String.Format("Recoded {0} of {1}", m_completedCount, m_requestedCount)
            End If
        Else
            lbl.Text = String.Format("Recoded {0}", m_completedCount)
        End If

    End Sub

    ''' <summary>
    ''' The shift manager may raise this event on another thread. In that case BeginInvoke posts the
    ''' same handler to the UI thread without waiting, and the Else branch then does the work.
    ''' LogPaintTag(False) rolls the paint count into the new shift without adding to it. The
    ''' next-tag display is refreshed only when the item number passes the init validator.
    ''' </summary>
    Private Sub HandleShiftChangeEvent(ByVal sender As ShiftManager)

        Try
            If Me.InvokeRequired Then
                BeginInvoke(New ShiftManager.OnShiftChangeDelegate(AddressOf HandleShiftChangeEvent), sender)
            Else
                UpdateShiftDisplay()
                LogPaintTag(False)
                If m_initValidator.IsControlValid(txtItemNumber) Then UpdateUI()
            End If
        Catch ex As Exception
            ' Failures in this handler are logged and never shown to the user.
            AppLogger.LogMsg(LogLevel.ERR, "Exception in HandleShiftChangeEvent: {0}", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same pattern of posting to the UI thread. The scan is logged after the login
    ''' attempt, whether or not that attempt succeeded.
    ''' </summary>
    Private Sub m_badgecontrol_RxBarcode_ScannedCode(ByVal Sender As BadgeControl, ByVal data As String)

        If Me.InvokeRequired Then
            BeginInvoke(New BadgeControl.RxBarcodeDelegate(AddressOf m_badgecontrol_RxBarcode_ScannedCode), Sender,
                        data)
        Else
            HandleBadgeScan(data, False)
            AppLogger.LogMsg(LogLevel.INFO, "CALVENEX Badge Scanned: {0}", data)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when a user was logged in. With resetPwd set, the OrElse short-circuits and the
    ''' host is never asked. Otherwise the code relies on LookupUser setting user whenever it
    ''' returns True.
    ''' </summary>
    Private Function HandleBadgeScan(ByVal badge As String, ByVal resetPwd As Boolean) As Boolean

        Dim acceptAnyId As Boolean
        Dim user As CALVENEXUser

        acceptAnyId = resetPwd
        user = Nothing

        If resetPwd Then
            user = New CALVENEXUser()
            user.BadgeNumber = "Reset"
            user.EmployeeName = "Reset"
        End If

        AppLogger.LogMsg(LogLevel.INFO, "Looking up user for badge {0}", badge)

        If resetPwd OrElse m_coreClient.LookupUser(badge, user, False, DateTime.MinValue) Then

            AppLogger.LogMsg(LogLevel.INFO, "User {0} - {1} logged in", user.BadgeNumber, user.EmployeeName)

            ' After login the panel is hidden and the station status is reported to the host,
            ' using the current AllowReadWrite result.
            m_badgeReader.LogInUser(user)

            lblUser.Text = user.EmployeeName
            pnlLogIn.Visible = False

            m_coreClient.SetStationStatus(False, True, AllowReadWrite())

            Return True

        End If

        ' A failed lookup changes nothing on the form. The password menu shows a message on
        ' failure, while a badge scan only logs it.
        Return False

    End Function

    ''' <summary>
    ''' Ends whatever run is active by calling that mode's own stop routine. ReadTagForRewrite
    ''' shares StopReadTagForItemNumber with ReadTagForItemNumber. The remaining four modes need no
    ''' stop work.
    ''' </summary>
    Private Sub RestoreLastRunMode()

        Select Case m_runMode
            Case RunModes.RecodeTags
                StopRecode(False)
            Case RunModes.TagInitialization
                StopTagInitialization(False)
            Case RunModes.ReadTags
                DoStopReadTags()
            Case RunModes.KillTags
                EndKillTags(False)
            Case RunModes.ReadTagForItemNumber
                StopReadTagForItemNumber()
            Case RunModes.ReadTagForKill
                EndReadTagForKill()
            Case RunModes.EmployeeTagInit
                DoExitInitializeEmployeeTag(True)
            Case RunModes.BayTagInit
                DoExitInitializeBayTag(True)
            Case RunModes.ReadTagForRewrite
                StopReadTagForItemNumber()
            Case RunModes.RewriteTags
                StopReWrite(False)
            Case RunModes.Idle
                ' nothing to restore.
            Case RunModes.RepairFinishTags
                ' nothing to restore.
            Case RunModes.ReadTagForRepairFinish
                ' nothing to restore.
            Case RunModes.PaintRecodeTag
                ' nothing to restore.
        End Select

    End Sub

    ''' <summary>
    ''' The user is logged out before the active run is stopped. After that, the reason codes for
    ''' the installed resource are reloaded, and the host is told the new station status.
    ''' </summary>
    Private Sub HandleLogOut()

        pnlLogIn.Visible = True
        lblUser.Text = Nothing
        If btnEnableMultiKill.BackColor = Color.LightGreen Then
            btnKillTag.Enabled = False
        End If

        ToggleFormBorder(False, True)

        m_badgeReader.LogOutUser()

        RestoreLastRunMode()

        Select Case CStr(mnuInstalledResource.Tag)
            Case "Inventory Control"
                PopulateRecodeReasonCodes(cbRecodeReasonCode, "Inventory Control")
            Case "Kill Tag"
                PopulateRecodeReasonCodes(cbKillReasonCode, "Kill Tag")
            Case "Initialize Tags"
                PopulateRecodeReasonCodes(cbInitReasonCode, "Initialize Tags")
            Case "Repair Finish"
                PopulateRecodeReasonCodes(cbRepairReasonCode, "Repair Finish")
            ' These resources have no reason-code box to reload, so their case does nothing.
            Case "Tag Kill Complete", "RFID Verification", "Tag Initialize Verification", "Customer Return"
            Case "Paint Recode"
                PopulateRecodeReasonCodes(cbPaintReasonCode, "Paint Recode")
        End Select

        m_coreClient.SetStationStatus(False, True, AllowReadWrite())

    End Sub

    ''' <summary>
    ''' Iterates through items in master item table with specified code
    ''' and populates a ComboBox control with available reason codes.
    ''' </summary>
    ''' <param name="cbox">ComboBox that receives populated refrence codes.</param>
    ''' <param name="resource">Master item table code.</param>
    Private Sub PopulateRecodeReasonCodes(ByVal cbox As ComboBox, ByVal resource As String)

        ' The selected reason and the cached codes are cleared before the lookup. If the lookup
        ' then fails at 597, no stale reason remains, and IsRecodeReasonSelected returns False
        ' wherever a reason is required.
        m_reasonCode = Nothing
        m_recodeReasonCodes.Clear()

        Dim master_item_table As List(Of MasterItemRecord) = Nothing

        m_coreClient.GetItemsFromMasterTable(CORE_CLIENT_RECODE_REASON_CODE_TABLE, resource, master_item_table,
                                             False, DateTime.MinValue)

        If master_item_table Is Nothing OrElse
            master_item_table.Count = 0 Then

            BigMessageBox.Show("Unable to find any items in Master Items table with Code " + resource,
                               "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return

        End If

        ' A green multi-kill button means multi-kill mode is on. In that mode the grid's code
        ' column is detached from its list before being refilled.
        If btnEnableMultiKill.BackColor = Color.LightGreen Then
            colCode.DataSource = Nothing
            colCode.Items.Clear()
        End If

        cbox.Sorted = True
        cbox.Items.Clear()
        cbox.ResetText()

        ' Records with an empty Code are skipped. Each remaining code is stored with its CodeData,
        ' and those entries become the combo box items.
        For Each item As MasterItemRecord In master_item_table
            If Not String.IsNullOrEmpty(item.Code) Then
                m_recodeReasonCodes.Add(item.Code, New CodeInfo(item.Code, item.CodeData))
            End If
        Next

        For Each item As CodeInfo In m_recodeReasonCodes.Values
            cbox.Items.Add(item)
        Next

        ' In multi-kill mode the grid column gets one string per code, for example "K1   -
        ' Damaged". It is preceded by a blank entry when no reason is required, so a row can be
        ' left without one.
        If btnEnableMultiKill.BackColor = Color.LightGreen Then
            Dim reasonCodeList As List(Of String) = New List(Of String)
            If Not App.Configuration.RecodeReasonRequired Then
                reasonCodeList.Add("")
            End If
            For Each item As CodeInfo In m_recodeReasonCodes.Values
                reasonCodeList.Add(item.Code & "   -   " & item.Data1)
            Next
            colCode.DataSource = reasonCodeList
            If colCode.Items.Count = 1 Then
                colCode.DisplayIndex = 0
            End If
        End If

        ' When exactly one reason exists it is selected automatically, saving the operator a
        ' click.
        If cbox.Items.Count = 1 Then
            cbox.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Returns True whenever reasons are optional; otherwise m_reasonCode must hold non-blank text.
    ''' </summary>
    Private Function IsRecodeReasonSelected() As Boolean

        If App.Configuration.RecodeReasonRequired Then
            Return Not String.IsNullOrWhiteSpace(m_reasonCode)
        End If

        Return True

    End Function

    ''' <summary>
    ''' The list is reloaded when a refresh is asked for or no valid reason is selected yet. Because
    ''' m_reasonCode is cleared first, a required reason makes this return False until one is chosen
    ''' again. The items are DisplayString text, not CodeInfo entries. On an empty table the old
    ''' items stay in the box.
    ''' </summary>
    Private Function PopulateLabelItemList(ByVal refresh As Boolean, ByVal cb As ComboBox, ByVal masterTableCode As String) As Boolean

        If refresh OrElse Not IsRecodeReasonSelected() Then
            m_reasonCode = Nothing
            Dim master_item_table As List(Of MasterItemRecord) = Nothing

            m_coreClient.GetItemsFromMasterTable(CORE_CLIENT_RECODE_REASON_CODE_TABLE, masterTableCode,
                                                 master_item_table, False, DateTime.MinValue)

            If master_item_table Is Nothing OrElse
                master_item_table.Count = 0 Then
                BigMessageBox.Show("No valid inventory control reason codes found", "Error", MessageBoxButtons.OK,
                                   MessageBoxIcon.Error)
            Else
                cb.Items.Clear()
                For Each item As MasterItemRecord In master_item_table
                    cb.Items.Add(item.DisplayString)
                Next
            End If
        End If

        Return IsRecodeReasonSelected()

    End Function

    ''' <summary>
    ''' Inactivity reported by the badge control logs the user out on the UI thread.
    ''' </summary>
    Private Sub HandleInactivity(ByVal sender As BadgeControl)

        If Me.InvokeRequired Then
            BeginInvoke(New BadgeControl.InactivityDelegate(AddressOf HandleInactivity), sender)
        Else
            HandleLogOut()
        End If
    End Sub

    ''' <summary>
    ''' A non-null reply is stored as m_stationAccess, which SetRunMode needs before it allows tag
    ''' initialization. Plant and station codes assigned by the host replace the configured ones,
    ''' and the configuration is written only when they differ. A value above 255 makes CByte throw;
    ''' the exception is logged, and the status display is not updated.
    ''' </summary>
    Private Sub HandleConnectionStatusChanged(ByVal sender As Object, connected As Boolean, ByVal reply As StationLogOnReply)

        Try
            If Me.InvokeRequired Then
                BeginInvoke(New HostControl.ConnectionStatusChangedDelegate(AddressOf HandleConnectionStatusChanged),
                            sender, connected, reply)
            Else
                If reply IsNot Nothing Then
                    m_stationAccess = reply
                    If m_stationAccess.PlantCode <> App.Configuration.CALVENEX96_PlantCode OrElse
                        m_stationAccess.StationId <> App.Configuration.CALVENEX96_StationId Then
                        App.Configuration.CALVENEX96_PlantCode = CByte(m_stationAccess.PlantCode)
                        App.Configuration.CALVENEX96_StationId = CByte(m_stationAccess.StationId)
                        App.Configuration.Write()
                    End If
                    lblTagDataValue.Text = String.Format("MFR:{0}, PLANT:{1}, ST:{2}", App.Configuration.CALVENEX96_MfrCode,
                                                         App.Configuration.CALVENEX96_PlantCode,
                                                         App.Configuration.CALVENEX96_StationId)
                End If
                UpdateHostStatus()
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "Exception in HandleConnectionStatusChanged: {0}", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Every duplicate is logged. When warn-and-disable is configured, the disable flag is written
    ''' to the configuration so it survives a restart, the active run is stopped, and Read mode is
    ''' selected. Init then requires the first resource code before the flag is cleared.
    ''' </summary>
    Private Sub HandleDuplicateTagProduced(ByVal obs As TagObservation, disableStation As Boolean)
        Try
            If Me.InvokeRequired Then
                BeginInvoke(New HostControl.DuplicateTagProducedDelegate(AddressOf HandleDuplicateTagProduced), obs, disableStation)
            Else
                AppLogger.LogMsgUncond(LogLevel.ERR, "Duplicate Tag Produced, it will be blocked: {0}", obs.ToString())
                If (App.Configuration.DuplicateTagWarnAndDisable) Then
                    App.Configuration.InDuplicateTagDisableState = True
                    App.Configuration.Write()
                    lblTagInitDisabled.Visible = App.Configuration.InDuplicateTagDisableState
                    ' Show warning to user
                    BigMessageBox.Show("Duplicate Tag Produced, tag initialization suspended: " + obs.ToString,
                                           "Duplicate Tag", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Disable station - and tag ops
                    RestoreLastRunMode()
                    ' If Read is already the selected mode, SetRunMode only repaints the buttons
                    ' and skips its mode setup.
                    SetRunMode(btnMenuReadTag)
                Else
                    BigMessageBox.Show("Duplicate Tag Produced: " + obs.ToString,
                                           "Duplicate Tag", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "Exception in HandleDuplicateTagProduced: {0}", ex)
        End Try
    End Sub

End Class
