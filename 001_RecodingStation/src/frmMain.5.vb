Option Strict On
Option Explicit On

Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal.TDS
Imports System.Text.RegularExpressions
Imports RenleTro.Windows.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Form Data"

    ' Run Mode
    Private Property ddTWLgE2hd As RunModes ' another name of m_runMode
        Get
            Return m_runMode : End Get
        Set(value As RunModes)
            m_runMode = value : End Set
    End Property

    ' Form Validators
    Private Property OiP25K86rT As FormValidator ' another name of m_formValidator1
        Get
            Return m_formValidator1 : End Get
        Set(value As FormValidator)
            m_formValidator1 = value : End Set
    End Property
    Private Property fuh2xFPhrP As FormValidator ' another name of m_formValidator7
        Get
            Return m_formValidator7 : End Get
        Set(value As FormValidator)
            m_formValidator7 = value : End Set
    End Property

    ' RFID Controls
    Private Property oQT2kJBYKP As M5eControl ' another name of m5eNetwork
        Get
            Return m5eNetwork : End Get
        Set(value As M5eControl)
            m5eNetwork = value : End Set
    End Property
    Private Property Ni02nZXkE8 As CoreClientControl ' another name of m_calvenexClient
        Get
            Return m_calvenexClient : End Get
        Set(value As CoreClientControl)
            m_calvenexClient = value : End Set
    End Property

    ' Log On
    Private Property vgZWXlJyLy As StationLogOnReply ' another name of m_stationAccess
        Get
            Return m_stationAccess : End Get
        Set(value As StationLogOnReply)
            m_stationAccess = value : End Set
    End Property

    ' Config
    Private Property UtrWjZM3Zr As Boolean ' another name of _EnableWriteTag
        Get
            Return _EnableWriteTag : End Get
        Set(value As Boolean)
            _EnableWriteTag = value : End Set
    End Property

    ' Counters
    Private DPSW2eUcRf As Integer
    Private zJKWWsKxus As Integer

    ' Record Comments
    Private UpHWiV0LkE As String
    Private hOC2cPBKjU As String

    ' Item Number
    Private V2RWDZl1IN As RFIDItemBaseRecord
    Private GCAWTRKEpf As RFIDItemBaseRecord


    ' Tag Management
    Private Property NpkWYsmqdT As IAWCTag ' another name of m_currentTag
        Get
            Return m_currentTag : End Get
        Set(value As IAWCTag)
            m_currentTag = value : End Set
    End Property
    Private Property l1hWlQubRL As TagManager ' another name of m_tagManager
        Get
            Return m_tagManager : End Get
        Set(value As TagManager)
            m_tagManager = value : End Set
    End Property


#End Region


    Private Sub WriteTagHandler(ByVal IsSuccess As Boolean, ByVal Record As WriteTagRecord, ByVal Message As String)
        If Record IsNot Nothing Then

            Dim lvi As ListViewItem
            ' Rows are keyed by the original tag's full hex. Repeated reports for the same tag
            ' update one row instead of adding new ones.
            If Not lsvRecodeRecords.Items.ContainsKey(Record.OriginalTag.GetHexStringFull) Then
                ' The encoding string is shown when the tag has one; otherwise the hex is shown.
                If String.IsNullOrWhiteSpace(Record.OriginalTag.GetEncodingString) Then
                    lvi = New ListViewItem(New String() {Record.OriginalTag.GetHexStringFull, "", Message})
                Else
                    lvi = New ListViewItem(New String() {Record.OriginalTag.GetEncodingString, "", Message})
                End If
                lvi.Name = Record.OriginalTag.GetHexStringFull
                lsvRecodeRecords.Items.Insert(0, lvi)
            Else
                lvi = lsvRecodeRecords.Items.Item(Record.OriginalTag.GetHexStringFull)
            End If

            If IsSuccess Then
                lvi.BackColor = Color.LightGreen
                lvi.SubItems(1).Text = Record.NewTag.GetEncodingString
                lvi.SubItems(2).Text = "Recode Successful"
                ' Move the record to the top of the list
                MoveToTopOfList(lsvRecodeRecords, lvi)

                ' Update tag observation
                SendTagObservation(CType(Record.OriginalTag, IAWCTag).ItemNumber, CType(Record.NewTag, IAWCTag), TagObservation.ObservationType.Modified)

                ' update the count status
                zJKWWsKxus += 1
                UpdateCountStatus(lblRecodeCountStatus)


            Else
                lvi.BackColor = Color.LightPink
                lvi.SubItems(2).Text = Message
            End If

            ' Check for completion
            If DPSW2eUcRf > 0 And zJKWWsKxus >= DPSW2eUcRf Then
                StopRecode(True)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The item itself is moved: Mono's ListView paints no sub-item text of a cloned item.
    ''' </summary>
    Private Sub MoveToTopOfList(ByVal List As ListView, ByVal Item As ListViewItem)
        List.Items.Item(Item.Index).Remove()
        List.Items.Insert(0, Item)
    End Sub

    Private Sub AddReadTagRecord(ByVal Tag As IAWCTag)
        Dim lvi As ListViewItem
        ' The tag must also be an EPCEncoding, or the CType throws.
        Dim epc As EPCEncoding = CType(Tag, EPCEncoding)
        ' The Visibility observation is sent only the first time a tag's hex appears in the list, so
        ' repeated reads do not resend it.
        If lsvRecodeRecords.Items.ContainsKey(epc.GetHexStringFull) Then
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
        If IsSuccess Then

            ' update the original tag observation
            SendTagObservation(OriginalTag, TagObservation.ObservationType.Visibility)
            ' update the new tag observation
            SendTagObservation(NewTag, TagObservation.ObservationType.Modified)

            ' update the count status
            zJKWWsKxus += 1
            lblRecodeResult.Text = "Tag written successfully"
            lblRecodeResult.ForeColor = Color.Black

            ' Clear current tag from placeholder
            NpkWYsmqdT = Nothing

        Else
            lblRecodeResult.Text = "Error writing tag: " & ErrorMessage
            lblRecodeResult.ForeColor = Color.Red
        End If

        ' Refresh read mode
        RefreshReadMode(False)

        ' Check for completion
        If DPSW2eUcRf > 0 And zJKWWsKxus >= DPSW2eUcRf Then
            StopRecode(True)
        End If
    End Sub


    Private Sub RefreshReadMode(ByVal Tags As List(Of RenleTro.RFID.ThingMagic.C1G2.RFIDTag))
        StopReadTagForItemNumber()
        ' More than one tag in the field shows the multi-tag message instead of an item number.
        If Tags.Count > 1 Then
            txtRecodeCurrentItemNumber.Text = MULTI_TAG_MESSAGE
        Else
            If Tags.Count = 0 Then
                txtRecodeCurrentItemNumber.Text = NO_TAG_MESSAGE
            Else
                Dim Tag As IAWCTag = CType(Tags(0).EPCData, IAWCTag)
                ' An EPCData of Nothing leaves the current item number blank.
                If Tag IsNot Nothing Then
                    txtRecodeCurrentItemNumber.Text = Tag.ItemNumber
                Else
                    txtRecodeCurrentItemNumber.Text = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The reason code is looked up only when validation found an item record.
    ''' </summary>
    Private Sub txtItemNumber_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles txtItemNumber.Leave
        If V2RWDZl1IN IsNot Nothing Then
            ' now look up the reason code for the item number record
            CheckItemWarning(V2RWDZl1IN)
        End If
    End Sub

    Private Sub btnTagInitStartStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTagInitStartStop.Click
        If InitialChecks() Then
            ' The button toggles by run mode. During the other recoding modes it is disabled. The
            ' two read-tag modes do nothing.
            Select Case ddTWLgE2hd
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

    Private Sub btnWriteTag_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWriteTag.Click
        If oQT2kJBYKP IsNot Nothing Then
            If ddTWLgE2hd = RunModes.TagInitialization Then
                ' Writes happen only when UtrWjZM3Zr is False and tag initialization is running.
                If Not UtrWjZM3Zr Then
                    ' write current placeholder tag
                    WriteTag(l1hWlQubRL.PeekNextTag)
                End If
            End If
        End If
    End Sub

#Region "Validation"

    Protected Function ValidateItemNum(ByVal Ctrl As Control) As Boolean
        ' This guards against re-entry while the call rewrites Ctrl.Text. Any nested call made
        ' during that time returns False.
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
        V2RWDZl1IN = Nothing
        Ctrl.Text = ItemNumber

        ' On a match the first two characters are dropped. The field is rewritten and the caret is
        ' moved to the end, so the user keeps typing after the shortened text.
        If Regex.IsMatch(ItemNumber, ITEMNUMBER_CALVENEX_REGEX) Then
            ItemNumber = ItemNumber.Substring(2)
            Ctrl.Text = ItemNumber
            CType(Ctrl, TextBox).SelectionStart = Ctrl.Text.Length
        End If

        If Not Regex.IsMatch(ItemNumber, ITEMNUMBER_REGEX) Then
            Valid = False
        ElseIf Ni02nZXkE8.LookupItemBase(ItemNumber, V2RWDZl1IN) Then
            lblInitItemNumDescription.Text = V2RWDZl1IN.Description
            Valid = True
        Else
            Valid = False
        End If
        RunNow = False
        Return Valid
    End Function

    Private Sub InitFields_OnControlValidating(ByVal Ctrl As Control, ByVal IsValid As Boolean)
        btnTagInitStartStop.Enabled = InitialChecks() AndAlso OiP25K86rT.AllControlsAreValid
    End Sub

#End Region

#Region "Tag Initialization"

    Private Sub StartTagInitialization()
        Dim ProcessCode As Byte

        ' Only do a single item type
        If ddTWLgE2hd <> RunModes.Idle Then
            Exit Sub
        End If

        ' The process code is looked up before the tag manager is touched. On failure the tag
        ' manager keeps its earlier settings.
        Dim LookupItemNumber As Boolean = Ni02nZXkE8.LookupProcessCodeFromItemBase(txtItemNumber.Text, ProcessCode)

        If Not LookupItemNumber Then
            lblMessageValue.Text = "An error occured looking up the process code for this tag."
            Exit Sub
        End If


        l1hWlQubRL.ItemNumber = txtItemNumber.Text
        l1hWlQubRL.ProcessCode = ProcessCode
        ' CByte raises an OverflowException for values outside 0 to 255.
        l1hWlQubRL.PlantCode = CByte(vgZWXlJyLy.PlantCode)
        l1hWlQubRL.StationId = CByte(vgZWXlJyLy.StationId)

        UpHWiV0LkE = txtComment.Text
        ' A quantity that is not a whole number of at least 1 starts nothing, and no message is
        ' shown. The counter is reset only after the quantity is accepted.
        If Integer.TryParse(txtQuantity.Text.Trim, DPSW2eUcRf) AndAlso DPSW2eUcRf >= 1 Then
            zJKWWsKxus = 0

            ' No selection leaves the reason code as Nothing.
            If cbInitReasonCode.SelectedIndex > -1 Then
                hOC2cPBKjU = CType(cbInitReasonCode.SelectedItem, Globals.CodeInfo).Code
            Else
                hOC2cPBKjU = Nothing
            End If

            pnlInitConfig.Enabled = False
            App.Configuration.LastItemNumber = txtItemNumber.Text
            ' Set to write mode
            SetRunMode(RunModes.TagInitialization)
            ' Must follow SetRunMode, so the next tag id shown belongs to the new run.
            UpdateNextTagId()
            ' Clear the write buffer
            oQT2kJBYKP.ClearWriteTagBuffer()
        End If

    End Sub

    Private Sub StopTagInitialization(ByVal ClearAll As Boolean)
        If ddTWLgE2hd = RunModes.TagInitialization Then
            pnlInitConfig.Enabled = True
            lblNextTagIdValue.Text = Nothing

            ' Set to Idle Mode
            SetRunMode(RunModes.Idle)

            If ClearAll Then
                txtItemNumber.Text = Nothing
                lblInitItemNumDescription.Text = Nothing
                txtComment.Text = Nothing
                ' The quantity goes back to "1", the smallest value StartTagInitialization
                ' accepts.
                txtQuantity.Text = "1"
            End If
            txtItemNumber.Focus()
        End If
    End Sub

#End Region

    Private Sub WriteTag(ByVal Tag As IAWCTag)
        RefreshReadMode(True)
        lblResultValue.Text = "Writing tag..."
        lblResultValue.ForeColor = Color.Black

        NpkWYsmqdT = Tag


        oQT2kJBYKP.StartWriteTag(5000, CType(Tag, EPCEncoding))
    End Sub

    ''' <summary>
    ''' On success the placeholder is advanced, so the next write gets a new id.
    ''' </summary>
    Private Sub WriteTagHandler(ByVal Record As WriteTagRecord)
        If Record.IsSuccess Then
            SendTagObservation(CType(Record.NewTag, IAWCTag), TagObservation.ObservationType.Initialize)

            ' update the count status
            zJKWWsKxus += 1

            ' add next placeholder tag
            l1hWlQubRL.GetNextTag()

            lblResultValue.Text = "Tag written successfully"
            lblResultValue.ForeColor = Color.Black

            ' update the last tag id
            lblLastTagIdValue.Text = Record.NewTag.GetTagUriString

            ' Clear current tag from placeholder
            NpkWYsmqdT = Nothing

            ' update the next tag id
            UpdateNextTagId()

        Else
            ' Get a new tag on a new tag error
            Select Case Record.ErrorCode
                Case WriteTagRecord.TagError.NewTagError
                    l1hWlQubRL.GetNextTag()
                    UpdateNextTagId()
                Case WriteTagRecord.TagError.MultiTagError
            End Select
            lblResultValue.Text = "Error writing tag: " & Record.LastError
            lblResultValue.ForeColor = Color.Red
        End If

        ' Refresh read mode
        RefreshReadMode(False)

        ' Check for completion
        If DPSW2eUcRf > 0 And zJKWWsKxus >= DPSW2eUcRf Then
            StopTagInitialization(True)
        End If

    End Sub

    Private Sub btnRWScanTag_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRWScanTag.Click
        If InitialChecks() Then
            Select Case ddTWLgE2hd
                Case RunModes.Idle
                    StartReadTagForItemNum()
                Case RunModes.ReadTagForRewrite
                    StopReadTagForItemNumber()
            End Select
        End If

    End Sub

    Private Sub btnRWStartStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRWStartStop.Click
        If InitialChecks() Then
            Select Case ddTWLgE2hd
                Case RunModes.Idle
                    StartItemNumberInitialization()
                Case RunModes.RewriteTags
                    StopReWrite(True)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Clears the reason code, the new item record and the related fields, so values from an
    ''' earlier item do not carry into the next read.
    ''' </summary>
    Private Sub StartReadTagForItemNum()
        If ddTWLgE2hd <> RunModes.Idle Then
            Exit Sub
        End If

        ' clear fields
        lblRWItemNumDescription.Text = Nothing
        txtRWItemNumber.Text = Nothing
        lblRWReasonCode.Text = Nothing
        hOC2cPBKjU = Nothing
        txtRWCurrentItemNumber.Text = Nothing
        lblRWCurrentItemNumDescription.Text = Nothing
        lblRWCountStatus.Text = Nothing
        GCAWTRKEpf = Nothing

        cbRWSubstitutionCode.Checked = False

        SetRunMode(RunModes.ReadTagForRewrite)
        oQT2kJBYKP.ReadTag(1000)
    End Sub

    Private Sub StartItemNumberInitialization()
        If ddTWLgE2hd <> RunModes.Idle Then
            Exit Sub
        End If

        Dim ItemProcessCode As Byte
        Dim LookupItemNumber As Boolean = Ni02nZXkE8.LookupProcessCodeFromItemBase(txtRWItemNumber.Text, ItemProcessCode)

        If Not LookupItemNumber Then
            lblRWMessage.Text = "An error occured looking up the process code for this tag."
            Exit Sub
        End If

        l1hWlQubRL.ItemNumber = txtRWItemNumber.Text
        l1hWlQubRL.ProcessCode = ItemProcessCode
        UpHWiV0LkE = ""

        ' The quantity validator must pass before CInt runs.
        If Not fuh2xFPhrP.IsControlValid(txtRWQuantity) Then
            lblRWMessage.Text = "Quantity must be greater than 0."
            Exit Sub
        Else
            DPSW2eUcRf = CInt(txtRWQuantity.Text)
        End If
        ' The counter is reset before the run mode changes, so the count shown starts at 0.
        zJKWWsKxus = 0
        pnlRWWriting.Enabled = False
        App.Configuration.LastItemNumber = txtRWItemNumber.Text
        ' Set to write mode
        SetRunMode(RunModes.RewriteTags)

        ' Update count status
        UpdateCountStatus(lblRWCountStatus)

        lblRWMessage.Text = Nothing
        lsvRWRecords.Items.Clear()

        ' The recode starts from the current item number typed in the form and the tag manager's
        ' next placeholder.
        StartReWrite(txtRWCurrentItemNumber.Text, l1hWlQubRL.PeekNextTag)

    End Sub

    Private Sub StopReWrite(ByVal ClearAll As Boolean)
        If ddTWLgE2hd = RunModes.RewriteTags Then
            pnlRWWriting.Enabled = True
            ' The write is stopped before returning to Idle, so the reader is not still writing
            ' while the form is re-enabled.
            oQT2kJBYKP.StopWriteTagWithWait(1500)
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

    Private Sub StartReWrite(ByVal CurrentItemNumber As String, ByVal NewTag As IAWCTag)
        RefreshReadMode(True)
        NpkWYsmqdT = NewTag
        ' The quantity is passed to the reader as well as kept in DPSW2eUcRf for the completion
        ' check.
        oQT2kJBYKP.StartRecodeTag(CurrentItemNumber, NewTag.ItemNumber, NewTag.ProcCode, DPSW2eUcRf)

    End Sub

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

            If Ni02nZXkE8.LookupItemBase(ItemNumber, ItemNumRecord) Then
                lblRWCurrentItemNumDescription.Text = ItemNumRecord.Description
                ' Revalidate the new item number
                fuh2xFPhrP.ReValidateControl(txtRWItemNumber)

                Return True
            Else
                ' A current item number that cannot be found blocks the rewrite.
                lblRWCurrentItemNumDescription.Text = "Item Number Not Found - cannot rewrite from tags with unknown item numbers."
                Return False
            End If

        Else
            Return False
        End If

    End Function

    Protected Function ValidateRewriteItemNum(ByVal Ctrl As Control) As Boolean
        lblRWItemNumDescription.Text = Nothing
        Dim ItemNumber As String

        ' Check Text
        If String.IsNullOrEmpty(Ctrl.Text) Then
            Return False
        Else
            ItemNumber = Ctrl.Text.Trim
            GCAWTRKEpf = Nothing

            If Regex.IsMatch(ItemNumber, ITEMNUMBER_CALVENEX_REGEX) Then
                ItemNumber = ItemNumber.Substring(2)
                Ctrl.Text = ItemNumber
                CType(Ctrl, TextBox).SelectionStart = Ctrl.Text.Length
            End If
        End If

        ' Check for regex match
        If Regex.IsMatch(ItemNumber, ITEMNUMBER_REGEX) Then

            If Ni02nZXkE8.LookupItemBase(ItemNumber, GCAWTRKEpf) Then
                DoCheckSubstitutionCode(GCAWTRKEpf)
                lblRWItemNumDescription.Text = GCAWTRKEpf.Description

                Return True
            Else
                Return False
            End If

        Else
            Return False
        End If

    End Function

    Private Sub RewriteTagValidator_OnControlValidating(ByVal Ctrl As Control, ByVal IsValid As Boolean)
        btnRWStartStop.Enabled = InitialChecks() AndAlso fuh2xFPhrP.AllControlsAreValid
    End Sub

    Private Sub cbRWSubstitutionCode_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbRWSubstitutionCode.CheckedChanged
        ' GCAWTRKEpf is filled only by a successful lookup in ValidateRewriteItemNum. Checking
        ' validity first keeps a stale or Nothing record from being used.
        If fuh2xFPhrP.IsControlValid(txtRWItemNumber) Then
            DoCheckSubstitutionCode(GCAWTRKEpf)
        End If

    End Sub

    ''' <summary>
    ''' Works out the substitution reason code from how the current item differs from the new one.
    ''' When the checkbox is set, the code is -1 and falls to the equipmental substitute code. If
    ''' the current item lookup fails, the code stays 0 and also ends up as equipmental substitute.
    ''' </summary>
    Private Sub DoCheckSubstitutionCode(ByVal ItemNumRecord As RFIDItemBaseRecord)
        Dim CurrentItemNumberRecord As RFIDItemBaseRecord = Nothing
        Dim SubstitutionCode As Integer = 0

        ' User required to enter a reason code
        If cbRWSubstitutionCode.Checked Then
            SubstitutionCode = -1
        Else
            If Ni02nZXkE8.LookupItemBase(txtRWCurrentItemNumber.Text, CurrentItemNumberRecord) Then
                ' 1: style is different
                If CurrentItemNumberRecord.Style <> ItemNumRecord.Style Then
                    SubstitutionCode = 1
                End If

                ' 2: size is different (modular length/width is different)
                If SubstitutionCode = 0 Then
                    If CurrentItemNumberRecord.ModularLength <> ItemNumRecord.ModularLength OrElse _
                    CurrentItemNumberRecord.ModularWidth <> ItemNumRecord.ModularWidth Then
                        SubstitutionCode = 2
                    End If
                End If

                ' 3: ic (millwork style code) is different and one contains XXX
                If SubstitutionCode = 0 Then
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

        ' Codes other than 1 to 9, including -1 and 0, map to the equipmental substitute code.
        Select Case SubstitutionCode
            Case 1
                hOC2cPBKjU = CHK_SUB_CODE_STYLE_DIFFERENT
            Case 2
                hOC2cPBKjU = CHK_SUB_CODE_SIZE_DIFFERENT
            Case 3
                hOC2cPBKjU = CHK_SUB_CODE_ASSORTMENT_BUNDLE_STYLE_DIFFERENT
            Case 4
                hOC2cPBKjU = CHK_SUB_CODE_FILLER_MATERIAL_USE_DIFFERENT
            Case 5
                hOC2cPBKjU = CHK_SUB_CODE_FILLER_MATERIAL_TYPE_DIFFERENT
            Case 6
                hOC2cPBKjU = CHK_SUB_CODE_SPECIES_DIFFERENT
            Case 7
                hOC2cPBKjU = CHK_SUB_CODE_FINISH_DIFFERENT
            Case 8
                hOC2cPBKjU = CHK_SUB_CODE_EXT_COLOR_DIFF
            Case 9
                hOC2cPBKjU = CHK_SUB_CODE_GRAIN_DIFFERS
            Case Else
                hOC2cPBKjU = CHK_SUB_CODE_EQUIPMENTAL_SUBSTITUTE
        End Select

        lblRWReasonCode.Text = hOC2cPBKjU
    End Sub

End Class
