' Runs three tag workflows on the main form: initializing new tags for an item number, recoding
' tags listed in lsvRecodeRecords, and rewriting tags read from the reader to a different item
' number. Each workflow starts from Idle, checks item numbers through m_coreClient lookups, sets a
' run mode and hands the work to m_rfidControl. Results come back through the two WriteTagHandler
' overloads or UpdateTagObservations, which send tag observations and count successes. The
' counters m_requestedCount and m_completedCount are shared by the workflows.
' StartTagInitialization and StartItemNumberInitialization reset them, and each of the three
' result handlers here ends the run once the completed count reaches the requested one.
Option Strict On
Option Explicit On

Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal.TDS
Imports System.Text.RegularExpressions
Imports RenleTro.Windows.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Form Data"

    ' Counters
    Private m_requestedCount As Integer
    ''' <summary>
    ''' m_completedCount counts successes in the current run and is compared with m_requestedCount
    ''' after each result. A requested count of zero or less turns off the completion stop.
    ''' </summary>
    Private m_completedCount As Integer

    ' Record Comments
    Private m_comment As String
    ''' <summary>
    ''' m_reasonCode comes from cbInitReasonCode when initialization starts, or from
    ''' DoCheckSubstitutionCode for rewrites. It is cleared to Nothing when a rewrite read begins.
    ''' m_comment holds txtComment for initialization and an empty string for rewrites.
    ''' </summary>
    Private m_reasonCode As String

    ' Item Number
    Private m_initItem As RFIDItemBaseRecord
    ''' <summary>
    ''' m_initItem is filled by a successful lookup in ValidateItemNum and read by
    ''' txtItemNumber_Leave. m_rewriteItem is filled by ValidateRewriteItemNum and used for the
    ''' substitution check. Both are set to Nothing before each new lookup.
    ''' </summary>
    Private m_rewriteItem As RFIDItemBaseRecord

#End Region


    ''' <summary>
    ''' Result handler for the recode workflow; a Nothing record is ignored. Rows in
    ''' lsvRecodeRecords are keyed by the original tag's full hex string, so a result for a tag
    ''' already listed (for example by AddReadTagRecord) updates that row instead of adding another.
    ''' Column 0 shows the original encoding, column 1 the new encoding and column 2 the status.
    ''' </summary>
    Private Sub WriteTagHandler(ByVal IsSuccess As Boolean, ByVal Record As WriteTagRecord, ByVal Message As String)
        If Record IsNot Nothing Then

            Dim lvi As ListViewItem
            If Not lsvRecodeRecords.Items.ContainsKey(Record.OriginalTag.GetHexStringFull) Then
                ' A tag with a blank encoding string is shown by its hex instead, so the first
                ' column still identifies it.
                If String.IsNullOrWhiteSpace(Record.OriginalTag.GetEncodingString) Then
                    lvi = New ListViewItem(New String() {Record.OriginalTag.GetHexStringFull, "", Message})
                Else
                    lvi = New ListViewItem(New String() {Record.OriginalTag.GetEncodingString, "", Message})
                End If
                ' ContainsKey and Items.Item(key) match on Name, so Name must be the hex string
                ' even when the text shows the encoding.
                lvi.Name = Record.OriginalTag.GetHexStringFull
                lsvRecodeRecords.Items.Insert(0, lvi)
            Else
                lvi = lsvRecodeRecords.Items.Item(Record.OriginalTag.GetHexStringFull)
            End If

            ' On success the row turns green, gets the new encoding and moves to the top, the
            ' change is reported as Modified under the original tag's item number, and one
            ' completion is counted. On failure the row turns pink and shows the reader's message,
            ' keeping any new encoding it already had.
            If IsSuccess Then
                lvi.BackColor = Color.LightGreen
                lvi.SubItems(1).Text = Record.NewTag.GetEncodingString
                lvi.SubItems(2).Text = "Recode Successful"
                ' Move the record to the top of the list
                MoveToTopOfList(lsvRecodeRecords, lvi)

                ' Update tag observation
                SendTagObservation(CType(Record.OriginalTag, IAWCTag).ItemNumber, CType(Record.NewTag, IAWCTag), TagObservation.ObservationType.Modified)

                ' update the count status
                m_completedCount += 1
                UpdateCountStatusLbl(lblRecodeCountStatus)


            Else
                lvi.BackColor = Color.LightPink
                lvi.SubItems(2).Text = Message
            End If

            ' Check for completion
            If m_requestedCount > 0 And m_completedCount >= m_requestedCount Then
                ' This check also runs after failures, but only a success raises the count. With a
                ' quantity of 3, the third success makes 3 >= 3 and StopRecode(True) ends the run.
                StopRecode(True)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The item itself is moved: Mono's ListView paints no sub-item text of a cloned item.
    ''' </summary>
    Private Sub MoveToTopOfList(ByVal List As ListView, ByVal Item As ListViewItem)
        ' Items.Item(Item.Index) is the same instance, so Remove detaches it from the list. Insert
        ' then adds that instance back at index 0, which ListView would reject while the item
        ' still belonged to it.
        List.Items.Item(Item.Index).Remove()
        List.Items.Insert(0, Item)
    End Sub

    ''' <summary>
    ''' Adds a yellow row for a tag seen by the reader. The row is keyed by the full hex string,
    ''' like the rows WriteTagHandler creates, so a later write result for the same tag updates this
    ''' row.
    ''' </summary>
    Private Sub AddReadTagRecord(ByVal Tag As IAWCTag)
        Dim lvi As ListViewItem
        ' The IAWCTag must also be an EPCEncoding; otherwise CType throws InvalidCastException.
        Dim epc As EPCEncoding = CType(Tag, EPCEncoding)
        ' The Visibility observation is sent only the first time a tag's hex appears in the list, so
        ' repeated reads do not resend it.
        If lsvRecodeRecords.Items.ContainsKey(epc.GetHexStringFull) Then
            ' A row that is already listed is left unchanged, so any result colour it already has
            ' is kept.
            lvi = lsvRecodeRecords.Items.Item(epc.GetHexStringFull)

        Else
            lvi = New ListViewItem(New String() {epc.GetEncodingString, "", ""})
            lvi.Name = epc.GetHexStringFull
            lvi.BackColor = Color.LightGoldenrodYellow
            lsvRecodeRecords.Items.Insert(0, lvi)

            ' update tag observation
            SendTagObservation(Tag, TagObservation.ObservationType.Visibility)
        End If
    End Sub

    ''' <summary>
    ''' Sends a Visibility observation for the original tag, then a Modified one for the new tag.
    ''' </summary>
    Private Sub UpdateTagObservations(ByVal OriginalTag As IAWCTag, ByVal NewTag As IAWCTag, ByVal IsSuccess As Boolean, ByVal ErrorMessage As String)
        ' Only a success counts toward completion and clears m_currentTag. On failure m_currentTag
        ' is kept and the error text is shown in red. Either way SetEnableWriteTag(False) is
        ' called and the completion check runs.
        If IsSuccess Then

            ' update the original tag observation
            SendTagObservation(OriginalTag, TagObservation.ObservationType.Visibility)
            ' update the new tag observation
            SendTagObservation(NewTag, TagObservation.ObservationType.Modified)

            ' update the count status
            m_completedCount += 1
            lblRecodeResult.Text = "Tag written successfully"
            lblRecodeResult.ForeColor = Color.Black

            ' Clear current tag from placeholder
            m_currentTag = Nothing

        Else
            lblRecodeResult.Text = "Error writing tag: " & ErrorMessage
            lblRecodeResult.ForeColor = Color.Red
        End If

        ' Refresh read mode
        SetEnableWriteTag(False)

        ' Check for completion
        If m_requestedCount > 0 And m_completedCount >= m_requestedCount Then
            StopRecode(True)
        End If
    End Sub


    ''' <summary>
    ''' Ends the item-number read first. It then shows the single tag's item number, or a message
    ''' when no tag or several tags answered, because the current item number must come from exactly
    ''' one tag.
    ''' </summary>
    Private Sub RefreshReadMode(ByVal Tags As List(Of RenleTro.RFID.ThingMagic.C1G2.RFIDTag))
        StopReadTagForItemNumber()
        If Tags.Count > 1 Then
            txtRecodeCurrentItemNumber.Text = MULTI_TAG_MESSAGE
        Else
            If Tags.Count = 0 Then
                txtRecodeCurrentItemNumber.Text = NO_TAG_MESSAGE
            Else
                ' When a reading's EPC data is Nothing, Tag is Nothing and the field is blanked
                ' rather than left showing an old number.
                Dim Tag As IAWCTag = CType(Tags(0).EPCData, IAWCTag)
                If Tag IsNot Nothing Then
                    txtRecodeCurrentItemNumber.Text = Tag.ItemNumber
                Else
                    txtRecodeCurrentItemNumber.Text = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaving the field runs the warning check only when ValidateItemNum found a record for the
    ''' typed number.
    ''' </summary>
    Private Sub txtItemNumber_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles txtItemNumber.Leave
        If m_initItem IsNot Nothing Then
            ' now look up the reason code for the item number record
            CheckItemWarning(m_initItem)
        End If
    End Sub

    ''' <summary>
    ''' Start/stop toggle for initialization. In ReadTagForItemNumber and ReadTagForKill a click
    ''' does nothing. In the other listed busy modes the button is disabled instead, since
    ''' StartTagInitialization runs only from Idle.
    ''' </summary>
    Private Sub btnTagInitStartStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTagInitStartStop.Click
        If AllowReadWrite() Then
            Select Case m_runMode
                Case RunModes.ReadTagForItemNumber
                Case RunModes.ReadTagForKill

                Case RunModes.Idle
                    StartTagInitialization()
                Case RunModes.TagInitialization
                    StopTagInitialization(False)
                Case RunModes.ReadTags, RunModes.RecodeTags, RunModes.KillTags, RunModes.RepairFinishTags
                    btnTagInitStartStop.Enabled = False
            End Select
        End If

    End Sub

    ''' <summary>
    ''' PeekNextTag is used here, and GetNextTag is called only in WriteTagHandler after a success
    ''' or a NewTagError. So the placeholder tag advances only on those results, and any other
    ''' failure writes the same tag again on the next click.
    ''' </summary>
    Private Sub btnWriteTag_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWriteTag.Click
        If m_rfidControl IsNot Nothing Then
            If m_runMode = RunModes.TagInitialization Then
                ' Writes happen only when _EnableWriteTag is False and tag initialization is running.
                If Not _EnableWriteTag Then
                    ' write current placeholder tag
                    WriteTag(m_tagManager.PeekNextTag)
                End If
            End If
        End If
    End Sub

#Region "Validation"

    ''' <summary>
    ''' Validator for txtItemNumber. It trims the text, drops a recognised prefix, checks
    ''' ITEMNUMBER_REGEX and looks the number up, setting m_initItem and the description label only
    ''' on success. The Static RunNow flag lives across calls: a call made while another is still
    ''' running returns False at once, without touching m_initItem or the text. Empty text returns
    ''' False before the flag is checked.
    ''' </summary>
    Protected Function ValidateItemNum(ByVal Ctrl As Control) As Boolean
        Static RunNow As Boolean = False

        lblInitItemNumDescription.Text = Nothing

        ' Check Text
        If String.IsNullOrEmpty(Ctrl.Text) Then
            Return False
        End If

        Dim Valid As Boolean = False
        If RunNow Then
            Return Valid
        End If

        RunNow = True
        Dim ItemNumber As String = Ctrl.Text.Trim
        m_initItem = Nothing
        ' Writing the trimmed text back keeps the control in step with the value being checked.
        Ctrl.Text = ItemNumber

        If Regex.IsMatch(ItemNumber, ITEMNUMBER_CALVENEX_REGEX) Then
            ' When the text matches ITEMNUMBER_CALVENEX_REGEX, its first two characters are
            ' dropped. The rest is what gets validated and shown, and the caret moves to its end.
            ItemNumber = ItemNumber.Substring(2)
            Ctrl.Text = ItemNumber
            CType(Ctrl, TextBox).SelectionStart = Ctrl.Text.Length
        End If

        If Not Regex.IsMatch(ItemNumber, ITEMNUMBER_REGEX) Then
            Valid = False
        ElseIf m_coreClient.LookupItemBase(ItemNumber, m_initItem) Then
            lblInitItemNumDescription.Text = m_initItem.Description
            Valid = True
        Else
            Valid = False
        End If
        ' Reset on both outcomes, so the next call is not treated as nested.
        RunNow = False
        Return Valid
    End Function

    ''' <summary>
    ''' Start is enabled only while read/write is allowed and every control under m_initValidator is
    ''' valid; the arguments are not used.
    ''' </summary>
    Private Sub InitFields_OnControlValidating(ByVal Ctrl As Control, ByVal IsValid As Boolean)
        btnTagInitStartStop.Enabled = AllowReadWrite() AndAlso m_initValidator.AllControlsAreValid
    End Sub

#End Region

#Region "Tag Initialization"

    ''' <summary>
    ''' Runs only from Idle. It looks up the process code for the typed item number and loads the
    ''' tag manager with the item, process, plant and station codes. It then reads the quantity, and
    ''' only a whole number of 1 or more starts the run. A failed lookup stops early with a message,
    ''' while a bad quantity exits silently after the tag manager has already been loaded.
    ''' </summary>
    Private Sub StartTagInitialization()
        Dim ProcessCode As Byte

        ' Only do a single item type
        If m_runMode <> RunModes.Idle Then
            Exit Sub
        End If

        Dim LookupItemNumber As Boolean = m_coreClient.LookupProcessCodeFromItemBase(txtItemNumber.Text, ProcessCode)

        If Not LookupItemNumber Then
            lblMessageValue.Text = "An error occured looking up the process code for this tag."
            Exit Sub
        End If


        m_tagManager.ItemNumber = txtItemNumber.Text
        m_tagManager.ProcessCode = ProcessCode
        ' CByte raises OverflowException when the plant code or station id is outside 0 to 255.
        m_tagManager.PlantCode = CByte(m_stationAccess.PlantCode)
        m_tagManager.StationId = CByte(m_stationAccess.StationId)

        m_comment = txtComment.Text
        ' TryParse writes 0 into m_requestedCount when the text is not a number, so entries such
        ' as "abc" or "0" do not start a run.
        If Integer.TryParse(txtQuantity.Text.Trim, m_requestedCount) AndAlso m_requestedCount >= 1 Then
            m_completedCount = 0

            If cbInitReasonCode.SelectedIndex > -1 Then
                ' The selected item must be a Globals.CodeInfo. With nothing selected, the run
                ' carries no reason code.
                m_reasonCode = CType(cbInitReasonCode.SelectedItem, Globals.CodeInfo).Code
            Else
                m_reasonCode = Nothing
            End If

            pnlInitConfig.Enabled = False
            App.Configuration.LastItemNumber = txtItemNumber.Text
            ' Set to write mode
            SetRunMode(RunModes.TagInitialization)
            ' Clearing the reader's write buffer last discards anything left over from an earlier
            ' run before the first write of this one.
            UpdateUI()
            ' Clear the write buffer
            m_rfidControl.ClearWriteTagBuffer()
        End If

    End Sub

    ''' <summary>
    ''' Does nothing unless initialization is running. ClearAll, passed when the requested count is
    ''' reached, also empties the item number, description and comment and resets the quantity to 1.
    ''' The button passes False, so the entries stay for another run.
    ''' </summary>
    Private Sub StopTagInitialization(ByVal ClearAll As Boolean)
        If m_runMode = RunModes.TagInitialization Then
            pnlInitConfig.Enabled = True
            lblNextTagIdValue.Text = Nothing

            ' Set to Idle Mode
            SetRunMode(RunModes.Idle)

            If ClearAll Then
                txtItemNumber.Text = Nothing
                lblInitItemNumDescription.Text = Nothing
                txtComment.Text = Nothing
                txtQuantity.Text = "1"
            End If
            txtItemNumber.Focus()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Marks a write as in progress, records the tag in m_currentTag and asks the reader to write
    ''' its EPC encoding. The outcome arrives later in WriteTagHandler(Record), which calls
    ''' SetEnableWriteTag(False).
    ''' </summary>
    Private Sub WriteTag(ByVal Tag As IAWCTag)
        SetEnableWriteTag(True)
        lblResultValue.Text = "Writing tag..."
        lblResultValue.ForeColor = Color.Black

        m_currentTag = Tag


        m_rfidControl.StartWriteTag(5000, CType(Tag, EPCEncoding))
    End Sub

    ''' <summary>
    ''' Result handler for tag initialization. A success sends an Initialize observation, counts it,
    ''' takes the next placeholder tag and shows the written tag's URI. A NewTagError also takes a
    ''' new placeholder. A MultiTagError or any other code keeps the same tag for the next attempt.
    ''' </summary>
    Private Sub WriteTagHandler(ByVal Record As WriteTagRecord)
        If Record.IsSuccess Then
            SendTagObservation(CType(Record.NewTag, IAWCTag), TagObservation.ObservationType.Initialize)

            ' update the count status
            m_completedCount += 1

            ' add next placeholder tag
            m_tagManager.GetNextTag()

            lblResultValue.Text = "Tag written successfully"
            lblResultValue.ForeColor = Color.Black

            ' update the last tag id
            lblLastTagIdValue.Text = Record.NewTag.GetTagUriString

            ' Clear current tag from placeholder
            m_currentTag = Nothing

            ' update the next tag id
            UpdateUI()

        Else
            ' Get a new tag on a new tag error
            Select Case Record.ErrorCode
                Case WriteTagRecord.TagError.NewTagError
                    m_tagManager.GetNextTag()
                    UpdateUI()
                Case WriteTagRecord.TagError.MultiTagError
            End Select
            lblResultValue.Text = "Error writing tag: " & Record.LastError
            lblResultValue.ForeColor = Color.Red
        End If

        ' Refresh read mode
        SetEnableWriteTag(False)

        ' Check for completion
        If m_requestedCount > 0 And m_completedCount >= m_requestedCount Then
            ' Example: with a quantity of 5, the fifth success stops the run and clears the
            ' entries; failures never add to the count.
            StopTagInitialization(True)
        End If

    End Sub

    ''' <summary>
    ''' Only Idle starts the read that captures the current item number, and only ReadTagForRewrite
    ''' stops it. Clicks in any other mode are ignored.
    ''' </summary>
    Private Sub btnRWScanTag_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRWScanTag.Click
        If AllowReadWrite() Then
            Select Case m_runMode
                Case RunModes.Idle
                    StartReadTagForItemNum()
                Case RunModes.ReadTagForRewrite
                    StopReadTagForItemNumber()
            End Select
        End If

    End Sub

    ''' <summary>
    ''' A rewrite starts only from Idle and stops only from RewriteTags; stopping clears the entered
    ''' numbers and resets the quantity.
    ''' </summary>
    Private Sub btnRWStartStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRWStartStop.Click
        If AllowReadWrite() Then
            Select Case m_runMode
                Case RunModes.Idle
                    StartItemNumberInitialization()
                Case RunModes.RewriteTags
                    StopReWrite(True)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Clears every rewrite field and the reason code before reading, so values from a previous
    ''' rewrite cannot mix with the tag about to be read. If the substitution box was checked,
    ''' unchecking it raises its CheckedChanged handler.
    ''' </summary>
    Private Sub StartReadTagForItemNum()
        If m_runMode <> RunModes.Idle Then
            Exit Sub
        End If

        ' clear fields
        lblRWItemNumDescription.Text = Nothing
        txtRWItemNumber.Text = Nothing
        lblRWReasonCode.Text = Nothing
        m_reasonCode = Nothing
        txtRWCurrentItemNumber.Text = Nothing
        lblRWCurrentItemNumDescription.Text = Nothing
        lblRWCountStatus.Text = Nothing
        m_rewriteItem = Nothing

        cbRWSubstitutionCode.Checked = False

        SetRunMode(RunModes.ReadTagForRewrite)
        m_rfidControl.ReadTag(1000)
    End Sub

    ''' <summary>
    ''' Runs only from Idle. A failed process code lookup leaves everything as it was. A failed
    ''' quantity check exits after the tag manager has already taken the new item number and process
    ''' code. Only after both pass are the counters reset, the panel locked, the mode set and the
    ''' record list cleared.
    ''' </summary>
    Private Sub StartItemNumberInitialization()
        If m_runMode <> RunModes.Idle Then
            Exit Sub
        End If

        Dim ItemProcessCode As Byte
        Dim LookupItemNumber As Boolean = m_coreClient.LookupProcessCodeFromItemBase(txtRWItemNumber.Text, ItemProcessCode)

        If Not LookupItemNumber Then
            lblRWMessage.Text = "An error occured looking up the process code for this tag."
            Exit Sub
        End If

        m_tagManager.ItemNumber = txtRWItemNumber.Text
        m_tagManager.ProcessCode = ItemProcessCode
        m_comment = ""

        If Not m_rewriteValidator.IsControlValid(txtRWQuantity) Then
            lblRWMessage.Text = "Quantity must be greater than 0."
            Exit Sub
        Else
            ' CInt relies on the validator having accepted the text; the rejection message says
            ' the quantity must be above 0.
            m_requestedCount = CInt(txtRWQuantity.Text)
        End If
        m_completedCount = 0
        pnlRWWriting.Enabled = False
        App.Configuration.LastItemNumber = txtRWItemNumber.Text
        ' Set to write mode
        SetRunMode(RunModes.RewriteTags)

        ' Update count status
        UpdateCountStatusLbl(lblRWCountStatus)

        lblRWMessage.Text = Nothing
        lsvRWRecords.Items.Clear()

        ' The rewrite runs from the number in txtRWCurrentItemNumber toward the peeked placeholder
        ' tag, which supplies the target item number and process code. Nothing here advances the
        ' tag manager.
        StartReWrite(txtRWCurrentItemNumber.Text, m_tagManager.PeekNextTag)

    End Sub

    ''' <summary>
    ''' Does nothing unless a rewrite is running. The reader's write is stopped, with a wait, before
    ''' the mode returns to Idle.
    ''' </summary>
    Private Sub StopReWrite(ByVal ClearAll As Boolean)
        If m_runMode = RunModes.RewriteTags Then
            pnlRWWriting.Enabled = True
            m_rfidControl.StopWriteTagWithWait(1500)
            SetRunMode(RunModes.Idle)

            If ClearAll Then
                txtRWCurrentItemNumber.Text = Nothing
                lblRWCurrentItemNumDescription.Text = Nothing
                txtRWItemNumber.Text = Nothing
                lblRWItemNumDescription.Text = Nothing
                txtRWQuantity.Text = "1"
            End If
            txtRWCurrentItemNumber.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Marks the write as in progress, keeps NewTag as m_currentTag, and passes the reader both
    ''' item numbers and the target process code.
    ''' </summary>
    Private Sub StartReWrite(ByVal CurrentItemNumber As String, ByVal NewTag As IAWCTag)
        SetEnableWriteTag(True)
        m_currentTag = NewTag
        ' The quantity is passed to the reader as well as kept in m_requestedCount for the completion
        ' check.
        m_rfidControl.StartRecodeTag(CurrentItemNumber, NewTag.ItemNumber, NewTag.ProcCode, m_requestedCount)

    End Sub

    ''' <summary>
    ''' Validator for txtRWCurrentItemNumber, the number being rewritten from. Unlike the other
    ''' validators it looks up into a local record, and it rejects an unknown number with an
    ''' explanatory message in the description label.
    ''' </summary>
    Protected Function ValidateRewriteFromItemNum(ByVal Ctrl As Control) As Boolean
        lblRWCurrentItemNumDescription.Text = Nothing
        Dim ItemNumber As String
        Dim ItemNumRecord As RFIDItemBaseRecord

        ' Check Text
        If String.IsNullOrEmpty(Ctrl.Text) Then
            Return False
        Else
            ItemNumber = Ctrl.Text.Trim
            ItemNumRecord = Nothing

            If Regex.IsMatch(ItemNumber, ITEMNUMBER_CALVENEX_REGEX) Then
                ItemNumber = ItemNumber.Substring(2)
                Ctrl.Text = ItemNumber
                CType(Ctrl, TextBox).SelectionStart = Ctrl.Text.Length
            End If
        End If

        ' Check for regex match
        If Regex.IsMatch(ItemNumber, ITEMNUMBER_REGEX) Then

            If m_coreClient.LookupItemBase(ItemNumber, ItemNumRecord) Then
                ' txtRWItemNumber is revalidated because its result, through
                ' DoCheckSubstitutionCode, depends on the current item number entered here.
                lblRWCurrentItemNumDescription.Text = ItemNumRecord.Description
                ' Revalidate the new item number
                m_rewriteValidator.ReValidateControl(txtRWItemNumber)

                Return True
            Else
                lblRWCurrentItemNumDescription.Text = "Item Number Not Found - cannot rewrite from tags with unknown item numbers."
                Return False
            End If

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Validator for txtRWItemNumber, the target number. A found record also recomputes the
    ''' substitution reason before its description is shown. m_rewriteItem is cleared before the
    ''' lookup fills it.
    ''' </summary>
    Protected Function ValidateRewriteItemNum(ByVal Ctrl As Control) As Boolean
        lblRWItemNumDescription.Text = Nothing
        Dim ItemNumber As String

        ' Check Text
        If String.IsNullOrEmpty(Ctrl.Text) Then
            Return False
        Else
            ItemNumber = Ctrl.Text.Trim
            m_rewriteItem = Nothing

            If Regex.IsMatch(ItemNumber, ITEMNUMBER_CALVENEX_REGEX) Then
                ItemNumber = ItemNumber.Substring(2)
                Ctrl.Text = ItemNumber
                CType(Ctrl, TextBox).SelectionStart = Ctrl.Text.Length
            End If
        End If

        ' Check for regex match
        If Regex.IsMatch(ItemNumber, ITEMNUMBER_REGEX) Then

            If m_coreClient.LookupItemBase(ItemNumber, m_rewriteItem) Then
                DoCheckSubstitutionCode(m_rewriteItem)
                lblRWItemNumDescription.Text = m_rewriteItem.Description

                Return True
            Else
                Return False
            End If

        Else
            Return False
        End If

    End Function

    Private Sub RewriteTagValidator_OnControlValidating(ByVal Ctrl As Control, ByVal IsValid As Boolean)
        btnRWStartStop.Enabled = AllowReadWrite() AndAlso m_rewriteValidator.AllControlsAreValid
    End Sub

    Private Sub cbRWSubstitutionCode_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbRWSubstitutionCode.CheckedChanged
        ' m_rewriteItem is filled only by a successful lookup in ValidateRewriteItemNum. Checking
        ' validity first keeps a stale or Nothing record from being used.
        If m_rewriteValidator.IsControlValid(txtRWItemNumber) Then
            DoCheckSubstitutionCode(m_rewriteItem)
        End If

    End Sub

    ''' <summary>
    ''' Picks the reason code for changing from the current item to ItemNumRecord. A checked box
    ''' forces -1. Otherwise the two records are compared in a fixed order, and the first rule that
    ''' finds a difference wins, because each later rule runs only while the code is still 0.
    ''' </summary>
    Private Sub DoCheckSubstitutionCode(ByVal ItemNumRecord As RFIDItemBaseRecord)
        Dim CurrentItemNumberRecord As RFIDItemBaseRecord = Nothing
        Dim SubstitutionCode As Integer = 0

        ' User required to enter a reason code
        If cbRWSubstitutionCode.Checked Then
            SubstitutionCode = -1
        Else
            ' The current record is looked up again from the text box on every call, so the
            ' comparison uses whatever number is there now.
            If m_coreClient.LookupItemBase(txtRWCurrentItemNumber.Text, CurrentItemNumberRecord) Then
                ' 1: style is different
                If CurrentItemNumberRecord.Style <> ItemNumRecord.Style Then
                    SubstitutionCode = 1
                End If

                ' 2: size is different (modular length/width is different)
                If SubstitutionCode = 0 Then
                    ' Example: same style, different modular width and different species gives 2,
                    ' because the species rule runs only while the code is still 0.
                    If CurrentItemNumberRecord.ModularLength <> ItemNumRecord.ModularLength OrElse _
                    CurrentItemNumberRecord.ModularWidth <> ItemNumRecord.ModularWidth Then
                        SubstitutionCode = 2
                    End If
                End If

                ' 3: ic (millwork style code) is different and one contains XXX
                If SubstitutionCode = 0 Then
                    ' IsMatch with a pattern of plain letters is a substring test, so "XXX"
                    ' anywhere in either value qualifies; the two values must then also differ.
                    If Regex.IsMatch(CurrentItemNumberRecord.InsertCharacteristic, "XXX") OrElse Regex.IsMatch(ItemNumRecord.InsertCharacteristic, "XXX") Then
                        If CurrentItemNumberRecord.InsertCharacteristic <> ItemNumRecord.InsertCharacteristic Then
                            SubstitutionCode = 3
                        End If
                    End If
                End If

                ' 4: modular detail is different and one contains TBD
                If SubstitutionCode = 0 Then
                    If Regex.IsMatch(CurrentItemNumberRecord.ModularDetail, "TBD") OrElse Regex.IsMatch(ItemNumRecord.ModularDetail, "TBD") Then
                        If CurrentItemNumberRecord.ModularDetail <> ItemNumRecord.ModularDetail Then
                            SubstitutionCode = 4
                        End If
                    End If
                End If

                ' 5: modular detail is different and one contains XX
                If SubstitutionCode = 0 Then
                    ' A differing pair with "TBD" in either value is taken by rule 4 first. "XX"
                    ' here also matches inside "XXX".
                    If Regex.IsMatch(CurrentItemNumberRecord.ModularDetail, "XX") OrElse Regex.IsMatch(ItemNumRecord.ModularDetail, "XX") Then
                        If CurrentItemNumberRecord.ModularDetail <> ItemNumRecord.ModularDetail Then
                            SubstitutionCode = 5
                        End If
                    End If
                End If

                ' 6: species is different
                If SubstitutionCode = 0 AndAlso CurrentItemNumberRecord.Species <> ItemNumRecord.Species Then
                    SubstitutionCode = 6
                End If


                ' 7: fin code is different and one of them is the filler code
                If SubstitutionCode = 0 Then
                    ' Unlike the XXX, TBD and XX rules, this rule needs one finishing value to
                    ' equal FILLER_ITEM_NUMBER exactly.
                    If CurrentItemNumberRecord.FinishingCharacteristic = FILLER_ITEM_NUMBER OrElse ItemNumRecord.FinishingCharacteristic = FILLER_ITEM_NUMBER Then
                        If CurrentItemNumberRecord.FinishingCharacteristic <> ItemNumRecord.FinishingCharacteristic Then
                            SubstitutionCode = 7
                        End If
                    End If
                End If

                ' 8: exterior color is different
                If SubstitutionCode = 0 Then
                    If CurrentItemNumberRecord.ExteriorColor <> ItemNumRecord.ExteriorColor Then
                        SubstitutionCode = 8
                    End If
                End If

                ' 9: grain is different
                If SubstitutionCode = 0 Then
                    If CurrentItemNumberRecord.SpeciesCharacteristic <> ItemNumRecord.SpeciesCharacteristic Then
                        SubstitutionCode = 9
                    End If
                End If


            Else
                lblRWMessage.Text = "Error loading current item number pattern."
            End If

        End If

        ' Case Else covers -1 and 0, so a checked box, a current record that failed to load, or
        ' records equal on every compared field all give the equipmental substitute code.
        Select Case SubstitutionCode
            Case 1
                m_reasonCode = CHK_SUB_CODE_STYLE_DIFFERENT
            Case 2
                m_reasonCode = CHK_SUB_CODE_SIZE_DIFFERENT
            Case 3
                m_reasonCode = CHK_SUB_CODE_ASSORTMENT_BUNDLE_STYLE_DIFFERENT
            Case 4
                m_reasonCode = CHK_SUB_CODE_FILLER_MATERIAL_USE_DIFFERENT
            Case 5
                m_reasonCode = CHK_SUB_CODE_FILLER_MATERIAL_TYPE_DIFFERENT
            Case 6
                m_reasonCode = CHK_SUB_CODE_SPECIES_DIFFERENT
            Case 7
                m_reasonCode = CHK_SUB_CODE_FINISH_DIFFERENT
            Case 8
                m_reasonCode = CHK_SUB_CODE_EXT_COLOR_DIFF
            Case 9
                m_reasonCode = CHK_SUB_CODE_GRAIN_DIFFERS
            Case Else
                m_reasonCode = CHK_SUB_CODE_EQUIPMENTAL_SUBSTITUTE
        End Select

        ' The chosen code stays in m_reasonCode for the run and is shown to the operator.
        lblRWReasonCode.Text = m_reasonCode
    End Sub

End Class
