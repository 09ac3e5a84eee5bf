Imports System.Threading

Imports Westwind.Utilities
Imports RenleTro.Logger
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.RFID.ThingMagic.C1G2
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.CabineTRACK.CALVENEX

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Changed only through SetEnableWriteTag, which also sets the wait cursor and the button
    ''' states. While True, a write is armed: btnWriteTag stays disabled, and write responses in
    ''' TagInitialization reach WriteTagHandler only while this holds.
    ''' </summary>
    Private _EnableWriteTag As Boolean

#Region " Alternative Host Event Handlers "

    ''' <summary>
    ''' The host client may raise this off the UI thread. The method re-posts itself through
    ''' BeginInvoke, so the second pass runs on the UI thread where InvokeRequired is False. count
    ''' is not used, because UpdateHostStatus reads the count from m_coreClient itself.
    ''' </summary>
    Private Sub client_TagObservationSent(ByVal sender As Object, ByVal count As Integer)

        Try
            If Me.InvokeRequired Then
                ' BeginInvoke queues the call and returns at once, so the raising thread never
                ' waits on the UI. The argument array must follow the delegate's parameter order.
                Me.BeginInvoke(New HostControl.TagObservationSentDelegate(AddressOf client_TagObservationSent), New Object() {sender, count})
            Else
                UpdateHostStatus()
            End If
        Catch ex As Exception
            ' The whole exception object goes to the formatter here, while the reader handlers
            ' below log only ex.Message.
            AppLogger.LogMsg(LogLevel.EXCEPTION, "Error executing client_TagObservationSent: {0}", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same marshalling pattern as client_TagObservationSent. Both host events end in the same
    ''' status refresh.
    ''' </summary>
    Private Sub client_TagObservationStored(ByVal sender As Object, ByVal count As Integer)

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New HostControl.TagObservationStoredDelegate(AddressOf client_TagObservationStored), New Object() {sender, count})
            Else
                UpdateHostStatus()
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPTION, "Error executing client_TagObservationStored: {0}", ex)
        End Try

    End Sub

#End Region

#Region " M5E Tag Reader Event Handlers "

    ''' <summary>
    ''' connected is not read. Each refresh below takes the reader state from m_rfidControl and
    ''' AllowReadWrite instead, so the order of the three calls does not depend on the argument.
    ''' </summary>
    Private Sub M5ETagReader_ConnectionStatusChanged(ByVal connected As Boolean)

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf M5ETagReader_ConnectionStatusChanged), New Object() {connected})
            Else
                ' Update the status and button text
                UpdateReaderStatus()
                ' Button enables depend on AllowReadWrite, so they must be recomputed whenever the
                ' reader link changes.
                SetButtonStatus()
                ' Reports the station's busy and read/write state to the host, which keeps it
                ' current after a reconnect or drop.
                UpdateStationConnectionStatus()
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPTION, "Error executing M5ETagReader_ConnectionStatusChanged: {0}", ex.Message)
        End Try

    End Sub

    Private Sub M5ETagReader_CtrlStateChanged(sender As M5eControl, state As M5eControl.CtrlState)

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.StatusChangeDelegate(AddressOf M5ETagReader_CtrlStateChanged), New Object() {sender, state})
            Else
                ' A write is armed, but the controller now reports a state other than WritingTag.
                ' In TagInitialization an empty record with TagError.None is handed to
                ' WriteTagHandler, as if a write had responded. In any other mode the armed flag
                ' is simply cleared.
                If _EnableWriteTag And state <> M5eControl.CtrlState.WritingTag Then
                    If m_runMode = RunModes.TagInitialization Then
                        WriteTagHandler(New WriteTagRecord("", WriteTagRecord.TagError.None))
                    Else
                        SetEnableWriteTag(False)
                    End If
                End If
                UpdateControllerState()
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPTION, "Error executing M5ETagReader_CtrlStateChanged: {0}", ex.Message)
        End Try

    End Sub

    Private Sub M5ETagReader_ReaderInformationChange(sender As M5eControl, info As ReaderInformation)

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.ReaderInformationChangeDelegate(AddressOf M5ETagReader_ReaderInformationChange), New Object() {sender, info})
            Else
                'Do Nothing!!!
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPTION, "Error executing M5ETagReader_ReaderInformationChange: {0}", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Batch reads are routed by m_runMode. Modes with no Case here, such as EmployeeTagInit,
    ''' BayTagInit, PaintRecodeTag or RewriteTags, fall through, so the batch only marks activity.
    ''' </summary>
    Private Sub M5ETagReader_RFIDTagsRead(sender As M5eControl, tags As System.Collections.Generic.List(Of RFIDTag))

        'All tags read at this level get passed on the next level so they can be filtered
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.RFIDTagsReadDelegate(AddressOf M5ETagReader_RFIDTagsRead), New Object() {sender, tags})
            Else

                'Update the user interface to show there has been activity
                m_badgeReader.ActivityOccured()

                'Now if are in some form of Read Mode, then process the tags
                Select Case m_runMode
                    ' These write-oriented modes get their results from the write, kill or recode
                    ' responses below, not from batch reads.
                    Case RunModes.TagInitialization, RunModes.RecodeTags, RunModes.KillTags, RunModes.RepairFinishTags
                        'Ignore the tags
                    Case RunModes.Idle
                        'Ignore the tags
                    Case RunModes.ReadTags
                        ' ReadTags is the live inventory view. AddTagsToList merges each batch
                        ' into lvwInventory by key.
                        AddTagsToList(tags)
                    Case RunModes.ReadTagForItemNumber
                        RefreshReadMode(tags)
                    Case RunModes.ReadTagForKill
                        ' In ReadTagForKill the whole batch, possibly empty or holding several
                        ' tags, goes to m_Reader_KillTagCompleted.
                        m_Reader_KillTagCompleted(tags)
                    Case RunModes.ReadTagForRepairFinish
                        ' DoReadTagForRepairFinish first leaves the read mode, then accepts the
                        ' batch only if it holds exactly one tag.
                        DoReadTagForRepairFinish(tags)
                    Case RunModes.ReadTagForRewrite
                        m_Reader_ReadTagCompleted(tags)
                End Select
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPTION, "Error executing M5ETagReader_RFIDTagsRead: {0}", ex.Message)
        End Try

    End Sub

    Private Sub M5ETagReader_TagWriteResponse(ByVal sender As Object, ByVal record As WriteTagRecord)

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.TagWriteResponseDelegate(AddressOf M5ETagReader_TagWriteResponse), New Object() {sender, record})
            Else

                'Update the user interface to show there has been activity
                m_badgeReader.ActivityOccured()

                'Now if are in some form of Read Mode, then process the tags
                Select Case m_runMode
                    ' These modes are matched only so that a write response in them takes no
                    ' action.
                    Case RunModes.ReadTagForRepairFinish, RunModes.PaintRecodeTag
                    Case RunModes.RepairFinishTags
                        ' DoWriteCompleted records a Repair observation on success. On success or
                        ' failure alike it stops the rewrite and returns to Idle.
                        DoWriteCompleted(record)
                    Case RunModes.EmployeeTagInit
                        DoWriteEmpCompleted(record)
                    Case RunModes.BayTagInit
                        DoWriteBayCompleted(record)
                    Case RunModes.TagInitialization
                        ' A response arriving after the armed flag was cleared is dropped.
                        If _EnableWriteTag Then
                            WriteTagHandler(record)
                        End If
                End Select
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPTION, "Error executing M5ETagReader_TagWriteResponse: {0}", ex.Message)
        End Try

    End Sub

    Private Sub M5ETagReader_KillTagResponse(ByVal sender As M5eControl, _
                                             ByVal epc As EPCEncoding, _
                                             ByVal success As Boolean, _
                                             ByVal errorMessage As String)

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.KillTagResponseDelegate(AddressOf M5ETagReader_KillTagResponse), _
                               New Object() {sender, epc, success, errorMessage})
            Else
                'Update the user interface to show there has been activity
                m_badgeReader.ActivityOccured()

                ' The multi-kill button's LightGreen back colour acts as the multi-kill on flag,
                ' here and in SetButtonStatus.
                If btnEnableMultiKill.BackColor = Color.LightGreen Then
                    ' error will override successful kill
                    If success AndAlso epc Is Nothing Then
                        success = False
                        errorMessage = "No data found"
                    End If
                    If epc IsNot Nothing Then
                        If TypeOf epc Is IAWCTag Then
                            ' The logged EPC comes from m_ContinueToKill, not from the response's
                            ' epc. Only IAWCTag responses add the status and error text.
                            AppLogger.LogMsg(LogLevel.DEBUG, "KillTagResponse: " & m_ContinueToKill.FullEPCHexString & _
                                              " - Status: " & CStr(success) & " - Error Message: " & errorMessage)
                        Else
                            AppLogger.LogMsg(LogLevel.DEBUG, "KillTagResponse: " & m_ContinueToKill.FullEPCHexString)
                        End If

                    Else
                        AppLogger.LogMsg(LogLevel.DEBUG, "KillTagResponse: " & m_ContinueToKill.FullEPCHexString)
                    End If

                    ' Let's process this success/failure clearing the list for success.
                    Select Case m_runMode
                        ' Progress is reported only in KillTags. In any other mode a multi-kill
                        ' response is only logged.
                        Case RunModes.KillTags
                            m_Reader_KillTagProgress(epc, success, errorMessage)
                    End Select
                Else
                    ' In single-kill mode, success stands only for an IAWCTag. TypeOf on Nothing
                    ' is False, so success with a null epc also becomes "No data found".
                    If success Then
                        If Not TypeOf epc Is IAWCTag Then
                            success = False
                            errorMessage = "No data found"
                        End If
                    End If
                    Select Case m_runMode
                        ' Outside KillTags a single-kill response is dropped after the check
                        ' above.
                        Case RunModes.KillTags
                            m_Reader_KillTagProgress(epc, success, errorMessage)
                    End Select
                End If
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPTION, "Error executing M5ETagReader_KillTagResponse: {0}", ex.Message)
        End Try

    End Sub

    Private Sub M5ETagReader_RecodeResponse(sender As M5eControl, _
                                            success As Boolean, _
                                            record As WriteTagRecord, _
                                            errorMessage As String)

        ' Unlike the handlers above, there is no Try/Catch here. Exit Sub after BeginInvoke keeps
        ' the raising thread from running UI code, since the queued call does that work.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New M5eControl.RecodeResponseDelegate(AddressOf M5ETagReader_RecodeResponse), New Object() {sender, success, record, errorMessage})
            Exit Sub
        End If

        'Update the user interface to show there has been activity
        m_badgeReader.ActivityOccured()

        'Now if are in some form of Read Mode, then process the tags
        Select Case m_runMode
            'Process success/failure clear list.
            Case RunModes.RecodeTags
                ' RecodeTags uses the WriteTagHandler overload that takes success, record and
                ' message. TagInitialization uses the one taking only a record.
                WriteTagHandler(success, record, errorMessage)
            Case RunModes.RewriteTags
                ' In RewriteTags the recode result feeds the read-then-write progress instead.
                m_Reader_ReadWriteTagProgress(success, record, errorMessage)
        End Select

    End Sub


    Private Sub M5ETagReader_RewriteResponse(sender As M5eControl, _
                                             success As Boolean, _
                                             record As TagRecord, _
                                             errorMessage As String)

        If Me.InvokeRequired Then
            Me.BeginInvoke(New M5eControl.RewriteResponseDelegate(AddressOf M5ETagReader_RewriteResponse), New Object() {sender, success, record, errorMessage})
            Exit Sub
        End If

        'Update the user interface to show there has been activity
        m_badgeReader.ActivityOccured()

        Select Case m_runMode
            Case RunModes.RewriteTags
        End Select

    End Sub

    Private Sub M5ETagReader_RFIDTagRead(ByVal sender As M5eControl, ByVal tag As IAWCTag)

        If Me.InvokeRequired Then
            Me.BeginInvoke(New M5eControl.RFIDTagReadDelegate(AddressOf M5ETagReader_RFIDTagRead), New Object() {sender, tag})
            Exit Sub
        End If

        'Update the user interface to show there has been activity
        m_badgeReader.ActivityOccured()

        'Now if are in some form of Read Mode, then process the tags
        Select Case m_runMode
            ' In RecodeTags each decoded tag is collected through AddReadTagRecord. Other modes
            ' only mark activity.
            Case RunModes.RecodeTags
                AddReadTagRecord(tag)
            Case RunModes.RewriteTags
                ' In RewriteTags a single read counts as a known tag found.
                m_Reader_KnownTagFound(tag)
        End Select

    End Sub

    Private Sub M5ETagReader_FinishActivity(ByVal sender As M5eControl, ByVal activity As M5eControl.FinishActivity)

        If Me.InvokeRequired Then
            Me.BeginInvoke(New M5eControl.FinishActivityDelegate(AddressOf M5ETagReader_FinishActivity), New Object() {sender, activity})
            Exit Sub
        End If

        ' Forwarded whatever the run mode. OnFinishRecodeTagComplete sends the observation for
        ' writes, updates the grid and may end the paint run.
        OnFinishRecodeTagComplete(activity)

    End Sub

    Private Sub M5ETagReader_RFIDProcessTimeout(ByVal sender As M5eControl)

        If Me.InvokeRequired Then
            Me.BeginInvoke(New M5eControl.RFIDProcessTimeoutDelegate(AddressOf M5ETagReader_RFIDProcessTimeout), New Object() {sender})
            Exit Sub
        End If

        'Now if are in some form of Read Mode, then process the timeout
        Select Case m_runMode
            Case RunModes.Idle
                'Ignore the timeout
            Case RunModes.ReadTagForItemNumber
                ' An empty list makes a timeout look to RefreshReadMode like a read that found
                ' nothing.
                RefreshReadMode(New List(Of RFIDTag))
            Case RunModes.BayTagInit
                ' The timeout goes to the same completion handler a write response would reach.
                ' That handler always exits BayTagInit, so the station returns to Idle.
                DoWriteBayCompleted(New WriteTagRecord("", WriteTagRecord.TagError.None))
            Case RunModes.EmployeeTagInit
                ' Same for employee tags: DoWriteEmpCompleted always ends with
                ' DoExitInitializeEmployeeTag.
                DoWriteEmpCompleted(New WriteTagRecord("", WriteTagRecord.TagError.None))
        End Select

    End Sub

#End Region

#Region " Display Methods "

    ''' <summary>
    ''' Add the read tags to the inventory list or update the ones already listed
    ''' </summary>
    Private Sub AddTagsToList(ByVal tags As System.Collections.Generic.List(Of RFIDTag))

        ' Layout is suspended for the whole batch, so many inserts cause one relayout.
        Me.SuspendLayout()
        For Each tag As RFIDTag In tags
            ' The key is the decoded EPC text when the tag decoded, otherwise the raw hex. It
            ' becomes item.Name, so later batches find the same row.
            Dim key As String
            If tag.EPCData IsNot Nothing Then
                key = tag.EPCData.ToString()
            Else
                key = tag.FullEPCHexString
            End If
            Dim item As ListViewItem
            ' Find matches on item Name, which is set to the key only at insertion below.
            Dim found As ListViewItem() = lvwInventory.Items.Find(key, True)
            If found IsNot Nothing AndAlso found.Length > 0 Then
                item = found(0)
                ' Column 2 holds the read count as text. For example, "3" becomes "4" on another
                ' sighting.
                item.SubItems(2).Text = (CInt(item.SubItems(2).Text) + 1).ToString()
                item.BackColor = Color.White
                ' A fresh timestamp and white background restart the fade in FadeInventoryItems.
                item.Tag = DateTime.Now
            Else
                ' The description comes from the first type that matches: the item base
                ' description for IAWCTag (only if the lookup succeeds), then the placard colour
                ' code, the employee badge id, or the bay section id. Any other type leaves it
                ' empty.
                Dim calvenexTag As IAWCTag = TryCast(tag.EPCData, IAWCTag)
                Dim description As String = ""
                Dim itemBase As RFIDItemBaseRecord = Nothing
                If calvenexTag IsNot Nothing Then
                    If m_coreClient.LookupItemBase(calvenexTag.ItemNumber, itemBase, False, DateTime.MinValue) Then
                        description = itemBase.Description
                    End If
                Else
                    Dim placard As CALVENEXPlacard = TryCast(tag.EPCData, CALVENEXPlacard)
                    If placard IsNot Nothing Then
                        ' Concatenating with "" turns the value into a string and yields an empty
                        ' string for Nothing.
                        description = "" & placard.ColorCode
                    Else
                        Dim employee As CALVENEXEmployee = TryCast(tag.EPCData, CALVENEXEmployee)
                        If employee IsNot Nothing Then
                            description = "" & employee.BadgeId
                        Else
                            Dim bayTag As CALVENEXBayTag = TryCast(tag.EPCData, CALVENEXBayTag)
                            If bayTag IsNot Nothing Then
                                description = "" & bayTag.SectionId
                            End If
                        End If
                    End If
                End If
                item = New ListViewItem(New String() {key, description, (1).ToString()})
                item.Name = key
                item.BackColor = Color.White
                item.Tag = DateTime.Now
                ' Lets sub-items keep their own style instead of taking the row's back colour.
                item.UseItemStyleForSubItems = False
                ' Inserting at index 0 keeps the newest tag at the top.
                lvwInventory.Items.Insert(0, item)
                ' Counts distinct keys, not reads. btnClearInventory resets it together with the
                ' list.
                mi_totalTags += 1
                lblReadTagCount.Text = mi_totalTags.ToString()
            End If
        Next
        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Fade the inventory items that have not been read recently
    ''' </summary>
    Private Sub FadeInventoryItems()

        Me.SuspendLayout()
        For Each item As ListViewItem In lvwInventory.Items
            ' A Nothing Tag marks a fully faded row, which later ticks skip until a new read
            ' stamps it again.
            If item.Tag IsNot Nothing Then
                Dim lastSeen As DateTime
                If TypeOf item.Tag Is DateTime Then
                    lastSeen = DirectCast(item.Tag, DateTime)
                Else
                    lastSeen = DateTime.MinValue
                End If
                Dim elapsed As TimeSpan = DateTime.Now - lastSeen
                ' CInt rounds TotalSeconds, so 4.6 s counts as 5 and already starts fading.
                Dim seconds As Integer = CInt(elapsed.TotalSeconds)
                If seconds >= 5 Then
                    If seconds > 30 Then
                        seconds = 30
                    End If
                    ' The fade runs from 0 at 5 s to 1 at 30 s. At 15 s, fade = 10 / 25 = 0.4,
                    ' green = 255 - 41 = 214 and blue = 255 - 102 = 153. At 30 s the colour
                    ' reaches (255, 153, 0), from white.
                    Dim fade As Double = (seconds - 5) / 25
                    Dim alpha As Integer = 255
                    Dim red As Integer = 255
                    Dim green As Integer = 255 - CInt(102 * fade)
                    Dim blue As Integer = 255 - CInt(255 * fade)
                    item.BackColor = Color.FromArgb(alpha, red, green, blue)
                    If seconds = 30 Then
                        ' Once fully faded, the timestamp is dropped so the row is no longer
                        ' recomputed.
                        item.Tag = Nothing
                    End If
                End If
            End If
        Next
        Me.ResumeLayout()

    End Sub

    Private Sub UpdateStationConnectionStatus()

        ' The station counts as active in every mode except Idle and ReadTags, so plain inventory
        ' reads are not reported as work.
        Dim active As Boolean = m_runMode <> RunModes.Idle AndAlso m_runMode <> RunModes.ReadTags
        m_coreClient.SetStationStatus(active, True, AllowReadWrite())

    End Sub

    Private Sub UpdateHostStatus()

        Dim connected As Boolean = False
        Dim count As Integer = 0
        ' With no client the label shows the disconnected colours.
        If m_coreClient IsNot Nothing Then
            connected = m_coreClient.IsConnected
            count = m_coreClient.TagObservationCount
        End If
        Dim status As String = String.Format("", If(connected, "", ""))
        ' The observation count is appended only when positive.
        If count > 0 Then
            status &= String.Format("", count)
        End If
        tsslHostStatus.Text = status
        ' Foreground and background change together so the text stays readable on green or red.
        tsslHostStatus.ForeColor = If(connected, Color.Black, Color.White)
        tsslHostStatus.BackColor = If(connected, Color.LimeGreen, Color.Red)

    End Sub

    Private Sub SetRunMode(ByVal newMode As RunModes)

        ' Every mode change goes through here, which keeps the button states in step with
        ' m_runMode.
        m_runMode = newMode
        SetButtonStatus()

    End Sub

    Private Sub SetEnableWriteTag(ByVal enable As Boolean)

        _EnableWriteTag = enable
        If _EnableWriteTag Then
            btnWriteTag.Tag = If(btnWriteTag.Focused, "", "")
            btnKillTag.Tag = If(btnKillTag.Focused, "", "")
        Else
            If btnWriteTag.Tag.ToString() = "" Then
                btnWriteTag.Focus()
            End If
            If btnKillTag.Tag.ToString() = "" Then
                btnKillTag.Focus()
            End If
        End If
        ' The wait cursor shows exactly while a write is armed.
        Me.Cursor = If(_EnableWriteTag, Cursors.WaitCursor, Cursors.Default)
        SetButtonStatus()

    End Sub

    Private Sub UpdateReaderStatus()

        Dim connected As Boolean = False
        Dim serialNumber As String = ""
        If m_rfidControl IsNot Nothing Then
            ' The label is green only when AllowReadWrite holds, not merely when a control object
            ' exists.
            connected = AllowReadWrite()
            serialNumber = m_rfidControl.SerialNumber
        End If
        tsslRG900Status.Text = String.Format("", serialNumber)
        tsslRG900Status.ForeColor = If(connected, Color.Black, Color.White)
        tsslRG900Status.BackColor = If(connected, Color.LimeGreen, Color.Red)

    End Sub

    Private Sub SetButtonStatus()

        btnTagInitStartStop.Text = If(m_runMode = RunModes.TagInitialization, "", "")
        ' Tag initialization cannot start during an inventory read, and needs both reader access
        ' and valid init fields.
        btnTagInitStartStop.Enabled = m_runMode <> RunModes.ReadTags AndAlso AllowReadWrite() AndAlso m_initValidator.AllControlsAreValid()
        ' Input fields are editable only while Idle, so values cannot change under a running mode.
        txtItemNumber.ReadOnly = m_runMode <> RunModes.Idle
        txtComment.ReadOnly = m_runMode <> RunModes.Idle
        txtQuantity.ReadOnly = m_runMode <> RunModes.Idle
        ' The write button is live only in TagInitialization with no write armed, which prevents
        ' arming a second write over the first.
        btnWriteTag.Enabled = m_runMode = RunModes.TagInitialization AndAlso Not _EnableWriteTag
        btnRecodeStartStop.Text = If(m_runMode = RunModes.RecodeTags, "", "")
        btnRecodeStartStop.Enabled = AllowReadWrite() AndAlso m_recodeValidator.AllControlsAreValid()
        txtRecodeCurrentItemNumber.ReadOnly = m_runMode <> RunModes.Idle
        txtRecodeNewItemNumber.ReadOnly = m_runMode <> RunModes.Idle
        txtRecodeQty.ReadOnly = m_runMode <> RunModes.Idle
        btnRWStartStop.Text = If(m_runMode = RunModes.RewriteTags, "", "")
        btnRWStartStop.Enabled = AllowReadWrite() AndAlso m_rewriteValidator.AllControlsAreValid()
        txtRWCurrentItemNumber.ReadOnly = m_runMode <> RunModes.Idle
        txtRWItemNumber.ReadOnly = m_runMode <> RunModes.Idle
        txtRWQuantity.ReadOnly = m_runMode <> RunModes.Idle
        If btnEnableMultiKill.BackColor = Color.LightGreen Then
            ' Multi-kill needs a target and at least one grid row. Single kill needs only
            ' m_ContinueKillTag.
            btnKillTag.Enabled = m_ContinueToKill IsNot Nothing AndAlso dgvTags.Rows.Count > 0
        Else
            btnKillTag.Enabled = m_ContinueKillTag IsNot Nothing
        End If
        btnReadTagsStartStop.Text = If(m_runMode = RunModes.ReadTags, "", "")
        ' Inventory reading is blocked only during tag initialization. In other busy modes the
        ' click handler ignores the toggle.
        btnReadTagsStartStop.Enabled = m_runMode <> RunModes.TagInitialization AndAlso AllowReadWrite()

    End Sub

    Private Sub UpdateControllerState()

    End Sub

#End Region

#Region " Window State "

    Protected Sub SaveWindowState()

        'Record the location if it is visable
        If Me.WindowState = FormWindowState.Normal Then
            ' Location is read directly only in the normal state.
            App.Configuration.Location = Me.Location
        Else
            ' RestoreBounds gives the normal-state position when minimized or maximized, so a
            ' restore does not land at the maximized origin.
            App.Configuration.Location = Me.RestoreBounds.Location
        End If
        App.Configuration.WindowState = Me.WindowState
        App.Configuration.Write()

    End Sub

    Protected Sub RestoreWindowState()

        ' Point.Empty (0,0) is taken as "never saved", so a location saved exactly at 0,0 is not
        ' restored.
        If Not App.Configuration.Location.IsEmpty Then Me.Location = App.Configuration.Location

    End Sub

    Private Function CheckPassword(password As String) As Boolean

        Dim validPass As Boolean = False
        Using Pass As New frmEnterPassword
            If Pass.ShowDialog() = DialogResult.OK Then
                ' The password argument is compared with the MD5 text of the typed entry, so
                ' callers pass the stored hash, not plain text. Cancelling the dialog returns
                ' False with no message.
                If Security.EncryptStringMD5(Pass.Password) = password Then
                    validPass = True
                Else
                    MessageBox.Show("Invalid Password. Please try again.", "Incorrect Password", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        End Using
        Return validPass

    End Function

    Private Shared Sub ResetTextBox(TB As TextBox)

        TB.SuspendLayout()
        ' A read-only TextBox paints the system control colour unless BackColor is set explicitly.
        ' The colour is read while editable, then reassigned after ReadOnly, so the box locks but
        ' keeps its editable background.
        TB.ReadOnly = False
        Dim backColor As Color = TB.BackColor
        TB.ReadOnly = True
        TB.BackColor = backColor
        TB.ResumeLayout()

    End Sub
#End Region

#Region " Menu Buttons "

    Private Sub MenuButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMenuRecodeTag.Click, btnMenuRepairTag.Click, btnMenuInitTag.Click, btnMenuKillTag.Click, btnMenuReadTag.Click, btnMenuEmployeeTag.Click, btnMenuPaintedRecode.Click, btnMenuBayTag.Click, btnMenuRewrite.Click

        ' Menu switching happens only while Idle. Clicks during any other mode are ignored.
        If m_runMode = RunModes.Idle Then
            Dim button As Button = TryCast(sender, Button)
            SetRunMode(button)
        End If

    End Sub

    Private Sub btnLogOut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLogOut.Click

        HandleLogOut()

    End Sub

#End Region

End Class
