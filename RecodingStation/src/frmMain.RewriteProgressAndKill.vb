' Runs the tag-kill tab and reports tag rewrite progress for the main form, updating a list view
' or a grid as reader events arrive. Multi-tag mode is known only by btnEnableMultiKill's
' BackColor being LightGreen; SetMultiKillMode sets that colour, and almost every handler here
' branches on it. In multi mode a scan fills m_ContinueKillList and dgvTags. KillNextTag then
' starts a kill for the first checked row that matches a listed tag, and the kill progress handler
' removes that tag and calls KillNextTag again until none is left, when EndKillTags totals the
' grid. m_RunMode keeps a scan or kill from starting while another operation is running.
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.CALVENEX.TagObservation
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.ThingMagic.C1G2
Imports RenleTro.Windows.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Module-Level Variables"

    ''' <summary>
    ''' Tag passed to StartKillTag. A scan or KillNextTag sets it, and it is cleared after a success
    ''' or after any multi-mode outcome. A single-mode failure keeps it, so the next kill targets
    ''' the same tag.
    ''' </summary>
    Private m_ContinueToKill As RFIDTag
    ''' <summary>
    ''' Multi-mode tags still waiting for a kill attempt. Each attempt removes its tag whatever the
    ''' outcome, and KillNextTag matches grid rows only against this list, so a row whose tag is
    ''' gone cannot be picked again.
    ''' </summary>
    Private m_ContinueKillList As New List(Of RFIDTag)
    ''' <summary>
    ''' Row whose status cell (column 3) receives the outcome of the current multi-mode kill.
    ''' </summary>
    Private m_ContinueKillRow As DataGridViewRow
    ''' <summary>
    ''' Set only by a single-mode scan that returned an IAWCTag, and cleared after each kill
    ''' outcome.
    ''' </summary>
    Private m_ContinueKillTag As IAWCTag
#End Region

#Region "Controls"

#End Region

#Region "Tag Operations"

    ''' <summary>
    ''' Records each rewrite outcome in lsvRWRecords, with the original tag's full hex string as the
    ''' item key. Repeated reports for one tag therefore update the same item. A Nothing record
    ''' carries a general error that goes only to the result label. Rewriting stops once successes
    ''' reach a positive m_requestedCount, and a count of zero means no limit. With 5 requested, the
    ''' fifth success makes m_completedCount 5 &gt;= 5 and StopReWrite(True) runs.
    ''' </summary>
    Private Sub m_Reader_ReadWriteTagProgress(ByVal success As Boolean, ByVal record As WriteTagRecord, ByVal message As String)
        'progress report of a write request.  success = success, record = write record that was being performed,
        'message is error message.
        If (record Is Nothing) Then
            Me.lblRWResult.Text = message
        Else
            Me.lblRWResult.Text = Nothing
            'mark result in list view...
            Dim lvm As ListViewItem
            ' KnownTagFound uses the same key, so a tag already listed as read is found and
            ' recoloured here rather than added twice. New items go in at index 0 so the newest
            ' tag is on top.
            If Not Me.lsvRWRecords.Items.ContainsKey(record.OriginalTag.GetHexStringFull) Then
                lvm = New ListViewItem(New String() {record.OriginalTag.GetEncodingString, "", message})
                lvm.Name = record.OriginalTag.GetHexStringFull
                Me.lsvRWRecords.Items.Insert(0, lvm)
            Else
                lvm = Me.lsvRWRecords.Items(record.OriginalTag.GetHexStringFull)
            End If

            If success Then
                lvm.BackColor = Color.LightGreen
                lvm.SubItems(1).Text = record.NewTag.GetEncodingString
                lvm.SubItems(2).Text = "SUCCESS"
                MoveToTopOfList(Me.lsvRWRecords, lvm)
                ' The Modified observation pairs the original tag's item number with the newly
                ' written encoding.
                SendTagObservation(CType(record.OriginalTag, IAWCTag).ItemNumber, record.NewTag, TagObservation.ObservationType.Modified)
                ' Only successes count toward the requested total. A failed item stays pink and
                ' can succeed on a later report.
                Me.m_completedCount += 1
                UpdateCountStatusLbl(Me.lblRWCountStatus)
            Else
                lvm.BackColor = Color.LightPink
                lvm.SubItems(2).Text = message
                Me.lblRWResult.Text = message
            End If

            If Me.m_requestedCount > 0 And Me.m_completedCount >= Me.m_requestedCount Then
                Call StopReWrite(True)
            End If
        End If
    End Sub

    Private Sub m_Reader_KnownTagFound(ByVal tag As IAWCTag)
        'update the observation and list view to indicate that the tag has been read successfully
        Dim encoding As EPCEncoding = CType(tag, EPCEncoding)
        Dim lvm As ListViewItem
        ' The Visibility observation is added only the first time a tag's hex appears in the list.
        ' Yellow marks a tag that has been read but not yet written.
        If Me.lsvRWRecords.Items.ContainsKey(encoding.GetHexStringFull) Then
            ' Because ReadWriteTagProgress looks up this same hex key, its later result recolours
            ' this item.
            lvm = Me.lsvRWRecords.Items(encoding.GetHexStringFull)
        Else
            lvm = New ListViewItem(New String() {encoding.GetEncodingString, "", ""})
            lvm.Name = encoding.GetHexStringFull
            lvm.BackColor = Color.LightGoldenrodYellow
            Me.lsvRWRecords.Items.Insert(0, lvm)

            SendTagObservation(tag, ObservationType.Visibility)
        End If
    End Sub

    ''' <summary>
    ''' Stops the item-number read first. The item number is filled only when exactly one tag came
    ''' back; zero or several tags clear the field and explain why in the description label.
    ''' </summary>
    Private Sub m_Reader_ReadTagCompleted(ByVal tags As List(Of RFIDTag)) 'single read complete...(there should only be one item in list.)
        Call StopReadTagForItemNumber()
        If tags.Count > 1 Then
            Me.txtRWCurrentItemNumber.Text = ""
            Me.lblRWCurrentItemNumDescription.Text = "(More than one tag read)"
        ElseIf tags.Count = 0 Then
            Me.txtRWCurrentItemNumber.Text = ""
            Me.lblRWCurrentItemNumDescription.Text = "(NA - No record)"
        Else
            'get tag item number and description...
            Dim awct As IAWCTag = TryCast(tags(0).EPCData, IAWCTag)
            If awct IsNot Nothing Then
                Me.txtRWCurrentItemNumber.Text = awct.ItemNumber
            Else
                Me.txtRWCurrentItemNumber.Text = ""
                Me.lblRWCurrentItemNumDescription.Text = "(Non-CT or unknown tag: " & tags(0).FullEPCHexString
            End If
        End If
    End Sub

    ''' <summary>
    ''' The scan button follows the validator's overall state. If the form becomes invalid while
    ''' multi mode is on, multi mode is switched off and the grid cleared.
    ''' </summary>
    Private Sub KillValidator_ControlValidatedChanged(ByVal ctrl As Control, ByVal isValid As Boolean)
        'need at least one selected tag...
        Me.btnKillScanTag.Enabled = Me.m_KillValidator.AllControlsAreValid
        If Me.btnKillScanTag.Enabled = False And Me.btnEnableMultiKill.BackColor = Color.LightGreen Then
            Call SetMultiKillMode(False, True) 'turn off multi-mode
        End If
    End Sub

    Private Sub dgvTags_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs)
        ' Lets the grid absorb errors for cell values it cannot format or parse, instead of
        ' raising an exception.
        e.ThrowException = False
    End Sub

    Private Sub btnKillScanTag_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKillScanTag.Click
        ' Unchecking chkSelectAll also unchecks every existing row through its CheckedChanged
        ' handler.
        Me.chkSelectAll.Checked = False
        If Me.AllowReadWrite Then
            ' The button toggles: Idle starts a kill scan, ReadTagForKill ends it, and any other
            ' mode is ignored.
            Select Case Me.m_RunMode
                Case RunModes.Idle
                    Call StartReadTagForKill()
                Case RunModes.ReadTagForKill
                    Call EndReadTagForKill()
            End Select
        End If
    End Sub

    Private Sub btnKillTag_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKillTag.Click
        If Me.AllowReadWrite Then
            ' Multi mode needs a non-empty grid with at least one checked row before it asks for
            ' confirmation. Single mode only asks for confirmation.
            If Me.btnEnableMultiKill.BackColor = Color.LightGreen Then
                If Me.dgvTags.Rows.Count = 0 Then
                    BigMessageBox.Show("There are no items to kill.  Please scan tag(s) to kill.", "ARE YOU SURE?", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If

                'check if at least one row is checked...
                Dim noneSelected As Boolean = True
                For Each r As DataGridViewRow In Me.dgvTags.Rows
                    ' Rows are added with False in column 0, so each check cell holds a Boolean.
                    If CType(r.Cells(0).Value, Boolean) Then
                        noneSelected = False
                        Exit For
                    End If
                Next
                If noneSelected Then
                    BigMessageBox.Show("There are no items selected to kill.  Please select item(s) to kill.", "ARE YOU SURE?", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If

                If BigMessageBox.Show("Remove selected item(s) from the database?", "ARE YOU SURE?", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
            Else
                If BigMessageBox.Show("Remove selected item(s) from the database?", "ARE YOU SURE?", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
            End If

            Call KillNextTag()
        End If
    End Sub

    Private Sub StartReadTagForKill()
        ' The grid is emptied at the start of every scan attempt, so each multi-mode scan begins a
        ' fresh batch of rows.
        If Me.dgvTags.Rows.Count > 0 Then
            Me.dgvTags.Rows.Clear()
            Me.dgvTags.Update()
            Me.dgvTags.Refresh()
        End If

        ' Multi mode resets the batch list and labels. Single mode captures the reason code
        ' selected in the combo box at scan time. Both leave at once if another operation is
        ' running.
        If Me.btnEnableMultiKill.BackColor = Color.LightGreen Then
            Select Case Me.m_RunMode
                Case RunModes.Idle
                    Me.btnLogOut.Enabled = False 'performing operations
                    Me.lblKillMessage.Text = Nothing
                    Me.lblKillTagId.Text = Nothing
                    Me.m_ContinueKillList.Clear()
                Case Else
                    Exit Sub
            End Select
        Else
            Select Case Me.m_RunMode
                Case RunModes.Idle
                    Me.lblKillTagId.Text = Nothing
                    If Me.cbKillReasonCode.SelectedIndex > -1 Then
                        Me.m_reasonCode = CType(Me.cbKillReasonCode.SelectedItem, Globals.CodeInfo).Code
                    Else
                        Me.m_reasonCode = Nothing
                    End If
                Case Else
                    Exit Sub
            End Select
        End If

        ' The run mode is set before the read starts, so KillTagCompleted's call to
        ' EndReadTagForKill finds ReadTagForKill and returns to Idle.
        Call SetRunMode(RunModes.ReadTagForKill)
        Me.m_rfidControl.ReadTag(1000)
    End Sub

    Private Sub EndReadTagForKill()
        If Me.btnEnableMultiKill.BackColor = Color.LightGreen Then
            Me.btnLogOut.Enabled = True 'done performing operations
        End If

        ' Only a scan in progress is ended, so a later call cannot knock another mode back to
        ' Idle.
        If Me.m_RunMode = RunModes.ReadTagForKill Then
            Call SetRunMode(RunModes.Idle)
        End If
    End Sub

    ''' <summary>
    ''' In multi mode, walks the grid rows in order and, for each row, the remaining tags. It picks
    ''' the first checked row whose column 1 text equals a tag's IAWCTag.ToString, or its full hex
    ''' when the tag is not an IAWCTag. The row's reason text becomes m_reasonCode. Example: rows A
    ''' checked, B unchecked, C checked. After A's attempt removes its tag, the next call skips A
    ''' (no tag left), skips B (unchecked), picks C, and after C finds nothing and ends the batch.
    ''' </summary>
    Private Sub KillNextTag()
        If Me.btnEnableMultiKill.BackColor = Color.LightGreen Then
            Me.btnLogOut.Enabled = False 'performing operations
            ' The code is reset so a pass that finds no row carries no earlier code.
            Me.m_reasonCode = Nothing

            Me.m_ContinueKillRow = Nothing
            Dim found As Boolean = False
            For Each dr As DataGridViewRow In Me.dgvTags.Rows
                'we need to reference the corresponding tag record in our read list
                'so that we have the IAWCTag instead of having to parse it from the EPC hex string.
                For Each t As RFIDTag In Me.m_ContinueKillList
                    Dim awct As IAWCTag = Nothing
                    Try
                        awct = TryCast(t.EPCData, IAWCTag)
                    Catch ex As Exception

                    End Try
                    If awct IsNot Nothing Then

                        If awct.ToString = dr.Cells(1).Value.ToString And dr.Cells(0).Value = True Then
                            Me.m_ContinueToKill = t
                            Me.m_ContinueKillRow = dr
                            Me.m_reasonCode = dr.Cells(2).FormattedValue.ToString
                            found = True
                        End If
                    Else
                        If t.FullEPCHexString = dr.Cells(1).Value.ToString And dr.Cells(0).Value = True Then
                            Me.m_ContinueToKill = t
                            Me.m_ContinueKillRow = dr
                            Me.m_reasonCode = dr.Cells(2).FormattedValue.ToString
                            found = True
                        End If
                    End If

                    ' This exit and the next one together stop both loops at the first match.
                    If found Then Exit For
                Next
                If found Then Exit For
            Next


            'get next item to be killed
            If Me.m_ContinueKillRow IsNot Nothing Then
                Call SetRunMode(RunModes.KillTags)
                Call ShowKillInProgress()
                Me.m_rfidControl.StartKillTag(1000, Me.m_ContinueToKill)
            Else
                Call EndKillTags(False)
            End If
        Else
            ' Single mode kills the tag kept from the last scan, and only from Idle.
            If Me.m_RunMode = RunModes.Idle Then
                Call SetRunMode(RunModes.KillTags)
                Call ShowKillInProgress()
                Me.m_rfidControl.StartKillTag(1000, Me.m_ContinueToKill)
            End If
        End If
    End Sub

    ''' <summary>
    ''' In multi mode, counts every row whose status contains "SUCCESS", including rows done in
    ''' earlier passes. Example: 5 rows, 3 "SUCCESS!" and 2 "WAITING..." gives "3 of 5 items
    ''' completed in this log". With no "FAIL" row, multi mode is then turned off without clearing
    ''' the grid, so the results stay visible.
    ''' </summary>
    Private Sub EndKillTags(ByVal cancelled As Boolean)
        If Me.btnEnableMultiKill.BackColor = Color.LightGreen Then
            Me.btnLogOut.Enabled = True 'done performing operations
            'check how many total items in log (even if they were not 
            'processed this time) that have been processed...
            Dim successCount As Integer = 0
            For Each dr As DataGridViewRow In Me.dgvTags.Rows
                If dr.Cells(3).Value.ToString.Contains("SUCCESS") Then
                    successCount += 1
                End If
            Next
            'message a total of this
            Me.lblKillMessage.Text = successCount & " of " & Me.dgvTags.Rows.Count & " items completed in this log."

            'check for non-successes; multi-mode stays on while any item has failed.
            Dim hasFailures As Boolean = False
            For Each dr As DataGridViewRow In Me.dgvTags.Rows
                If dr.Cells(3).Value.ToString.Contains("FAIL") Then
                    hasFailures = True
                End If
            Next
            If Not hasFailures Then
                Me.SetMultiKillMode(False, False) 'turn off multi-mode
            End If
        End If

        ' Only a kill run returns to Idle and refocuses the scan button.
        If Me.m_RunMode = RunModes.KillTags Then
            Call SetRunMode(RunModes.Idle)
            Me.btnKillScanTag.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Handles the result of a kill scan. In multi mode, each returned tag is added to
    ''' m_ContinueKillList. A tag with EPC data also gets an unchecked "WAITING..." row, and that
    ''' row's column 1 text is what KillNextTag matches later. A tag without EPC data is added to
    ''' the list but gets no row.
    ''' </summary>
    Private Sub m_Reader_KillTagCompleted(ByVal tags As List(Of RFIDTag))
        If Me.btnEnableMultiKill.BackColor = Color.LightGreen Then
            If tags.Count = 0 Then
                Me.lblKillTagId.Text = "(NA - No record)"
            Else
                ' Reason codes are loaded before rows are added if the code column has no data
                ' source yet.
                If Me.colCode.DataSource Is Nothing Then
                    PopulateRecodeReasonCodes(Me.cbKillReasonCode, "RecodeReasons")
                End If
                'show how many were added and their corresponding tags...
                For Each rft As RFIDTag In tags
                    Me.m_ContinueToKill = rft
                    Me.m_ContinueKillList.Add(rft)
                    If Me.m_ContinueToKill.EPCData IsNot Nothing Then
                        Dim awct As IAWCTag = Nothing
                        Try
                            awct = TryCast(rft.EPCData, IAWCTag)
                        Catch ex As Exception

                        End Try

                        If awct IsNot Nothing Then
                            Me.lblKillTagId.Text = "Removing " & awct.ToString
                            Me.dgvTags.Rows.Add(False, awct.ToString, "", "WAITING...")
                        Else
                            Me.lblKillTagId.Text = "Removing " & rft.FullEPCHexString
                            Me.dgvTags.Rows.Add(False, rft.FullEPCHexString, "", "WAITING...")
                        End If
                    Else
                        Me.lblKillTagId.Text = "(Non-CT or unknown tag: " & rft.FullEPCHexString
                    End If
                Next
            End If

            ' When a reason is required, every row defaults to the first reason in the sorted key
            ' order of m_recodeReasonCodes.
            If App.Configuration.RecodeReasonRequired And m_recodeReasonCodes.Count > 0 Then
                Dim kl As IList(Of String) = m_recodeReasonCodes.Keys
                For Each r As DataGridViewRow In Me.dgvTags.Rows
                    r.Cells(2).Value = m_recodeReasonCodes(kl(0)).Code & "   -   " & m_recodeReasonCodes(kl(0)).Data1 ' an entry of colCode's list
                Next
            End If
        Else
            ' Single mode takes a target only when exactly one tag was read.
            If tags.Count > 1 Then
                Me.lblKillTagId.Text = "(More than one tag read)"
            ElseIf tags.Count = 0 Then
                Me.lblKillTagId.Text = "(NA - No record)"
            Else
                Me.m_ContinueToKill = tags(0)
                'get tag item number and description...
                Dim awct As IAWCTag = TryCast(Me.m_ContinueToKill.EPCData, IAWCTag)
                If awct IsNot Nothing Then
                    Me.m_ContinueKillTag = awct
                    Me.lblKillTagId.Text = awct.ToString
                Else
                    Me.lblKillTagId.Text = "(Non-CT or unknown tag: " & tags(0).FullEPCHexString
                End If
            End If
        End If
        ' Both modes end the scan here, so the scan button toggles back and the run mode returns
        ' to Idle.
        Call EndReadTagForKill()
    End Sub

    ''' <summary>
    ''' In multi mode, the outcome is written to the current row. Three results count as success: a
    ''' reported success, a non-IAWCTag encoding, and the specific "Unable to BlockWrite - new tag
    ''' found" message. Only a reported success on an IAWCTag sends a Kill observation.
    ''' </summary>
    Private Sub m_Reader_KillTagProgress(ByVal tag As EPCEncoding, ByVal success As Boolean, ByVal message As String)
        If Me.btnEnableMultiKill.BackColor = Color.LightGreen Then
            If success Then
                Dim killedTag As IAWCTag = Nothing
                killedTag = TryCast(tag, IAWCTag)
                If killedTag IsNot Nothing Then
                    Me.SendTagObservation(killedTag, ObservationType.Kill)
                End If
                Me.lblKillMessage.Text = "SUCCESS!"
                Me.m_ContinueKillRow.Cells(3).Value = "SUCCESS!"
                Me.lblKillMessage.ForeColor = Color.Black
                Me.lblKillLastTagId.Text = tag.GetTagUriString
            ElseIf Not TypeOf tag Is IAWCTag AndAlso tag IsNot Nothing Then
                'this shouldn't happen... a non IAWCTag was recently found so assume successful kill
                success = True
                Me.lblKillMessage.Text = "SUCCESS!"
                Me.m_ContinueKillRow.Cells(3).Value = "SUCCESS!"
                Me.lblKillMessage.ForeColor = Color.Black
                Me.lblKillLastTagId.Text = tag.GetTagUriString
            ElseIf message = "(Unable to BlockWrite - new tag found)" Then
                'assume blockwrite failed only because the death mark was changed.
                success = True
                Me.lblKillMessage.Text = "SUCCESS!"
                Me.m_ContinueKillRow.Cells(3).Value = "SUCCESS!"
                Me.lblKillMessage.ForeColor = Color.Black
                If tag IsNot Nothing Then
                    Me.lblKillLastTagId.Text = tag.GetTagUriString
                End If
            Else
                Me.lblKillMessage.Text = "FAILED: " & message
                Me.lblKillMessage.ForeColor = Color.Red
                Me.m_ContinueKillRow.Cells(3).Value = "FAILED (See kill message below)"
            End If
            'remove from lists...
            Me.m_ContinueKillList.Remove(Me.m_ContinueToKill)
            Me.m_ContinueKillTag = Nothing
            Me.m_ContinueToKill = Nothing
            ' The next kill is started from inside this progress handler, which chains the batch
            ' one tag at a time.
            If Me.m_ContinueKillList.Count > 0 Then
                Call KillNextTag()
            Else
                Call EndKillTags(False)
            End If
            Exit Sub
        End If

        ' Single mode: m_completedCount counts only successes and is the same counter the
        ' read/write progress handler increments. On failure m_ContinueToKill is kept, so pressing
        ' Kill again retries the same tag.
        Dim awct As IAWCTag = Nothing
        awct = TryCast(tag, IAWCTag)
        If success Then
            Me.SendTagObservation(awct, ObservationType.Kill)
            Me.m_completedCount += 1
            Me.lblKillMessage.Text = "SUCCESS!"
            Me.lblKillMessage.ForeColor = Color.Black
            Me.lblKillLastTagId.Text = tag.GetTagUriString
            Me.m_ContinueKillTag = Nothing
            Me.m_ContinueToKill = Nothing
        Else
            'show error messge...
            Me.lblKillMessage.Text = "FAILED: " & message
            Me.lblKillMessage.ForeColor = Color.Red
        End If
        ' EndKillTags returns the form from KillTags to Idle.
        Call EndKillTags(False)
    End Sub

    ''' <summary>
    ''' The configuration flag decides the direction, and SetMultiKillMode keeps that flag in step
    ''' with the button colour. Turning multi mode on requires a password whose
    ''' Security.EncryptStringMD5 result equals the configured value. Turning it off needs no
    ''' password and clears the grid.
    ''' </summary>
    Private Sub btnEnableMultiKill_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEnableMultiKill.Click
        If Not App.Configuration.MultiTagScanning Then
            Using dlg As New frmEnterPassword
                If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                    If Security.EncryptStringMD5(dlg.Password) = App.Configuration.InstalledResourceCode4 Then
                        Call SetMultiKillMode(True, True)
                    Else
                        MessageBox.Show("Wrong password.", "PASSWORD FAILED", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End Using
        Else
            Call SetMultiKillMode(False, True)
        End If
    End Sub

    ''' <summary>
    ''' Sets the configuration flag and the button colour that the other handlers test, then sets
    ''' the state of the related controls. Multi mode takes a reason code per row, so the shared
    ''' combo box is disabled. Single mode re-enables the combo box and, when a reason is required,
    ''' disables scanning until the validator turns it back on.
    ''' </summary>
    Private Sub SetMultiKillMode(ByVal enable As Boolean, ByVal clearGrid As Boolean)
        'load kill reason codes...
        PopulateRecodeReasonCodes(Me.cbKillReasonCode, "RecodeReasons")

        If enable Then
            App.Configuration.MultiTagScanning = True
            Me.btnEnableMultiKill.BackColor = Color.LightGreen
            Me.btnEnableMultiKill.Text = "Disable / Clear Multi-Tag Killing"
            Me.chkShareCode.Enabled = True
            Me.chkShareCode.Checked = False
            Me.chkSelectAll.Enabled = True
            Me.chkSelectAll.Checked = False
            Me.dgvTags.Enabled = True
            Me.cbKillReasonCode.Enabled = False
            Me.cbKillReasonCode.SelectedItem = Nothing
            Me.btnKillScanTag.Enabled = True
        Else
            App.Configuration.MultiTagScanning = False
            Me.btnEnableMultiKill.BackColor = Color.LightSalmon
            Me.btnEnableMultiKill.Text = "Enable / Start Fresh (Multi-Tag)"
            Me.chkShareCode.Enabled = False
            Me.chkShareCode.Checked = False
            Me.chkSelectAll.Enabled = False
            Me.chkSelectAll.Checked = False
            Me.dgvTags.Enabled = False
            Me.cbKillReasonCode.Enabled = True
            If App.Configuration.RecodeReasonRequired Then
                Me.btnKillScanTag.Enabled = False
            End If
        End If

        Me.btnKillTag.Enabled = False 'disable this for now unless it is triggered by read
        ' Either direction drops the current target and any pending batch tags.
        Me.m_ContinueToKill = Nothing
        Me.m_ContinueKillList.Clear()

        If clearGrid Then
            Me.dgvTags.Rows.Clear()
            Me.dgvTags.Update()
            Me.dgvTags.Refresh()
        End If
    End Sub

    Private Sub chkSelectAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSelectAll.CheckedChanged
        'select / unselect all checkboxes in dgvTag
        For Each r As DataGridViewRow In Me.dgvTags.Rows
            ' Checking or unchecking the box sets column 0 on every row, and KillNextTag's checked
            ' test reads that column.
            r.Cells(0).Value = If(chkSelectAll.Checked, True, False)
        Next
    End Sub

    ''' <summary>
    ''' Committing at once makes check and code edits raise CellValueChanged right away instead of
    ''' when the cell loses focus. Share-code copying and the checked-row tests then see the new
    ''' value.
    ''' </summary>
    Private Sub dgvTags_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvTags.CurrentCellDirtyStateChanged
        'make sure current cell is committed to grid for manipulation...
        If dgvTags.IsCurrentCellDirty Then
            dgvTags.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub dgvTags_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTags.CellValueChanged
        If e.ColumnIndex = Me.colCode.Index Then
            'a reason code row value has been changed.
            'check share code check box and if enabled,
            'change all code values to selection...
            If Me.chkShareCode.Checked Then
                ' The code cell that was just changed gives the value copied to every row.
                Dim v As String = dgvTags.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                For Each r As DataGridViewRow In Me.dgvTags.Rows
                    r.Cells(2).Value = v
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turning share code on copies row 0's code to every row. An empty grid is left as it is.
    ''' </summary>
    Private Sub chkShareCode_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShareCode.CheckedChanged
        If Me.chkShareCode.Checked AndAlso Me.dgvTags.Rows.Count > 0 Then
            'first row's code value is shared with all rows...
            Dim v As String = dgvTags.Rows(0).Cells(2).Value
            For Each r As DataGridViewRow In Me.dgvTags.Rows
                r.Cells(2).Value = v
            Next
        End If
    End Sub

    Private Sub RFTestValidator_ControlValidatedChanged(ByVal ctrl As Windows.Forms.Control, ByVal isValid As Boolean)
        'enable rf test only if na/calvenex order number fields are valid
        'n.b. this may not be the last field validated, but all are validated.
        Me.btnRFTScan.Enabled = Me.m_repairValidator.AllControlsAreValid
    End Sub

    Private Sub btnRFTScan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRFTScan.Click
        If Me.AllowReadWrite Then
            ' Toggles the same way as the kill scan button: Idle starts the read,
            ' ReadTagForRepairFinish exits it, and other modes are ignored.
            Select Case Me.m_RunMode
                Case RunModes.Idle
                    Call DoStartReadTagForRepairFinish()
                Case RunModes.ReadTagForRepairFinish
                    Call DoExitReadTagForRepairFinish()
            End Select
        End If
    End Sub

#End Region

End Class
