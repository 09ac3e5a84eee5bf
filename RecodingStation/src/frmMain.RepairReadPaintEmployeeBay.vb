' Drives several RFID jobs from one shared run mode: repairing a finish tag, reading an inventory,
' recoding painted items by color, and writing employee and bay tags. Each job starts only from
' Idle, sets the mode with SetRunMode and then starts a reader operation on m_rfidControl. Its
' result handler reports the outcome in labels and calls the matching exit routine, which stops
' the reader and returns the mode to Idle. A finish repair is a read step followed by a
' button-driven rewrite, and mo_RepairFinishItem carries the tag between them. The color codes
' loaded into the shared md_colorInfos fill the color combo and back ValidatePaintColor.
Imports System.Text.RegularExpressions
Imports RenleTro
Imports RenleTro.Logger
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.CALVENEX.Comm
Imports RenleTro.RFID.ThingMagic.C1G2
Imports System.Data.SqlClient
Imports Westwind.Utilities.Configuration
Imports RenleTro.Windows.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Class Variables "

    ''' <summary>
    ''' Shared by every instance of the form and keyed by color code. GetColorCodesFromMasterTable
    ''' clears and refills it, and ValidatePaintColor looks codes up in it.
    ''' </summary>
    Private Shared md_colorInfos As New SortedList(Of String, Globals.CodeInfo)

    ''' <summary>
    ''' Carries the tag under repair from the read step to the rewrite. It is cleared at the start
    ''' of each read and rebuilt by CheckPreFinishObservation, and DoStartReWriteTag writes its
    ''' FinishTagId.
    ''' </summary>
    Private mo_RepairFinishItem As Globals.FinishTagRepair

    ''' <summary>
    ''' Code of the color chosen when the current recode run started; it selects the painted items
    ''' fetched for the run.
    ''' </summary>
    Private ms_FIColorCode As String

    ''' <summary>
    ''' Count shown in lblReadTagCount; the clear-inventory button resets it to 0.
    ''' </summary>
    Private mi_totalTags As Integer

    ''' <summary>
    ''' Row cap for lsvFITagList; the oldest rows are removed first.
    ''' </summary>
    Private Const MAX_FI_GRID_SIZE As Integer = 50

    ''' <summary>
    ''' Painted item records for the run's color, filled by GetByParentItemColor and handed to the
    ''' reader when the recode starts.
    ''' </summary>
    Private mo_ColorList As List(Of PaintedItemRecord)

    ''' <summary>
    ''' Current color. DoStartFinishRecode sets it from the combo, ValidatePaintColor sets it on a
    ''' match, and a stop with field clearing sets it to Nothing.
    ''' </summary>
    Private mo_colorCode As Globals.CodeInfo

#End Region

    ''' <summary>
    ''' Works only from Idle. It disables repair and clears the previous tag and display so an
    ''' earlier result cannot be rewritten, then captures the reason code and asks the reader for a
    ''' single read.
    ''' </summary>
    Private Sub DoStartReadTagForRepairFinish()

        If m_runMode = RunModes.Idle Then

            btnRFTRepair.Enabled = False
            mo_RepairFinishItem = Nothing

            lblRFTTagId.Text = Nothing
            lblRFTTagId.BackColor = SystemColors.Control
            lblRFTStatus.Text = Nothing
            lblRFTStatus.BackColor = SystemColors.Control
            lsvRFTHistory.Items.Clear()

            ' With no reason selected the code becomes Nothing rather than keeping an earlier
            ' value.
            If cbRepairReasonCode.SelectedIndex > -1 Then

                m_reasonCode = CType(cbRepairReasonCode.SelectedItem, Globals.CodeInfo).Code

            Else

                m_reasonCode = Nothing

            End If

            ' The mode is set before the read starts so the result handler's call to
            ' DoExitReadTagForRepairFinish recognizes it and stops the read.
            SetRunMode(RunModes.ReadTagForRepairFinish)

            m_rfidControl.ReadTag(1500)

        End If

    End Sub

    ''' <summary>
    ''' Has no effect unless the mode is ReadTagForRepairFinish, so a second call changes nothing.
    ''' </summary>
    Private Sub DoExitReadTagForRepairFinish()

        If m_runMode = RunModes.ReadTagForRepairFinish Then

            SetRunMode(RunModes.Idle)
            m_rfidControl.StopReadTag()

        End If

    End Sub

    ''' <summary>
    ''' Handles the tags read while looking for a finish tag to repair.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DoReadTagForRepairFinish(ByVal e As List(Of RFIDTag))

        DoExitReadTagForRepairFinish()  'Always need to cleanup.
        ' Pink is the default result; only CheckPreFinishObservation can turn it yellow or green.
        lblRFTTagId.BackColor = Color.LightPink

        ' Exactly one tag is needed. Both zero and two or more tags only show a message, and the
        ' repair button stays disabled from the start step.
        If e.Count > 1 Then

            lblRFTTagId.Text = "Multiple tags present, remove until only one."

        ElseIf e.Count = 0 Then

            lblRFTTagId.Text = "No tags in the vicinity."

        Else

            Dim lo_FinishTag As IAWCTag = e.Item(0).EPCData

            If lo_FinishTag IsNot Nothing Then

                lblRFTTagId.Text = lo_FinishTag.ToString

                CheckPreFinishObservation(lo_FinishTag)

            Else

                ' When EPCData is Nothing the raw EPC hex is shown so the operator can see what
                ' was read.
                lblRFTTagId.Text = "Invalid finish tag " & e.Item(0).FullEPCHexString

            End If

        End If

    End Sub

    ''' <summary>
    ''' Accepts the tag only if its history has exactly one PreFinishIn observation and a painted
    ''' item is found for it. Only then is the target id built and repair enabled. Every outcome is
    ''' reported in lblRFTStatus.
    ''' </summary>
    Private Sub CheckPreFinishObservation(e As IAWCTag)

        'Get its history to make sure there is a pre tag.
        mo_RepairFinishItem = New Globals.FinishTagRepair(e)
        lsvRFTHistory.Items.Clear()

        Dim lo_TagHistList As List(Of TagObservation) = Nothing

        If m_dbManager.GetTagHistoryByObservationType(e.UniqueId, TagObservation.ObservationType.PreFinishIn, lo_TagHistList) Then

            If lo_TagHistList.Count = 1 Then    'Only if there is only one is it valid.

                mo_RepairFinishItem.PreFinishTagObs = lo_TagHistList(0)

                ' The observation's Comment is passed as the parent item color together with the
                ' pre-finish item number. A False return leaves repair disabled.
                If m_coreClient.GetPaintedItemByComponentItemAndParentItemColor(mo_RepairFinishItem.PreFinishTagId.ItemNumber, mo_RepairFinishItem.PreFinishTagObs.Comment, mo_RepairFinishItem.FinishItemRecord) Then


                    ' Builds the tag to write: the read tag's id with ProcCode set to FinalRepair
                    ' and ItemNumber replaced by the parent item base. DoStartReWriteTag writes
                    ' this value.
                    mo_RepairFinishItem.SetFinishTagId(e)
                    mo_RepairFinishItem.FinishTagId.ProcCode = ProcessCodes.FinalRepair
                    mo_RepairFinishItem.FinishTagId.ItemNumber = mo_RepairFinishItem.FinishItemRecord.ParentItemBase

                    ' If the built id equals the tag just read, the tag already carries
                    ' FinalRepair and the parent item, so nothing is written and the button stays
                    ' disabled.
                    If EPCMemory.Compare(mo_RepairFinishItem.FinishTagId, e) = 0 Then

                        lblRFTTagId.BackColor = Color.Yellow
                        lblRFTStatus.Text = "Tag has already been repaired."

                    Else

                        lblRFTTagId.BackColor = Color.PaleGreen
                        lblRFTStatus.Text = "Valid tag to repair."
                        btnRFTRepair.Enabled = True ' To allow for finish to get a tag.

                    End If

                    ' The history row is added in both the already-repaired and the valid case.
                    lsvRFTHistory.Items.Add(New ListViewItem(New String() {mo_RepairFinishItem.PreFinishTagObs.Timestamp.ToString, _
                                                                         mo_RepairFinishItem.PreFinishTagObs.ObsType.ToString, _
                                                                         mo_RepairFinishItem.PreFinishTagObs.Comment, _
                                                                         mo_RepairFinishItem.PreFinishTagId.ItemNumber, _
                                                                         mo_RepairFinishItem.FinishItemRecord.ParentItemBase}))

                Else

                    lblRFTStatus.Text = "No coresponding prefinish hanger."

                End If

            ElseIf lo_TagHistList.Count = 0 Then

                lblRFTStatus.Text = "No prefinish observation."

            Else

                ' Two or more PreFinishIn observations also reject the tag.
                lblRFTStatus.Text = "Too many finish observations."

            End If

        Else

            ' On a failed query the returned list is not inspected.
            lblRFTStatus.Text = "Could Not query the tag history."

        End If

    End Sub

    Private Sub btnRFTRepair_Click(sender As Object, e As EventArgs) Handles btnRFTRepair.Click

        ' AllowReadWrite gates every start button in this file.
        If AllowReadWrite() Then

            DoStartReWriteTag()

        End If

    End Sub

    ''' <summary>
    ''' Needs a validated mo_RepairFinishItem, because it writes FinishTagId; the button is enabled
    ''' only after CheckPreFinishObservation succeeds. The write buffer is cleared before the start,
    ''' as the employee and bay writes also do.
    ''' </summary>
    Private Sub DoStartReWriteTag()

        If m_runMode = RunModes.Idle Then

            SetRunMode(RunModes.RepairFinishTags)

            lblKillResult.Text = ""
            m_rfidControl.ClearWriteTagBuffer()

            m_rfidControl.StartReWriteTag(1000, mo_RepairFinishItem.FinishTagId)

        End If


    End Sub

    Private Sub DoStopReWriteTag()

        ' Disabled on every stop, so each further repair needs a fresh read.
        btnRFTRepair.Enabled = False

        If m_runMode = RunModes.RepairFinishTags Then

            ' Waits up to 1500 for the writer to stop before returning to Idle.
            m_rfidControl.StopWriteTagWithWait(1500)
            SetRunMode(RunModes.Idle)

            btnRFTScan.Focus()

        End If

    End Sub

    Private Sub DoWriteCompleted(ByVal e As WriteTagRecord)

        Dim ls_Status As String = ""

        Dim lo_newFinishTag As IAWCTag = Nothing

        ' Pink stays only on failure; a successful write with a tag resets it.
        lblRFTStatus.BackColor = Color.LightPink

        If e.IsSuccess Then

            lo_newFinishTag = e.NewTag

            If lo_newFinishTag Is Nothing Then

                ' A success that carries no tag is still reported as an error.
                ls_Status = "Tag is Nothing in WriteTagError event."

            Else

                ' The new tag is recorded as a Repair observation before the screen shows
                ' it.
                SendTagObservation(lo_newFinishTag, TagObservation.ObservationType.Repair)

                lblRFTTagId.BackColor = Color.PaleGreen
                lblRFTTagId.Text = lo_newFinishTag.ToString()

                ls_Status = "Tag updated."

                lblRFTStatus.BackColor = SystemColors.Control

            End If

        Else

            ' The reader's last error text is appended to the message.
            ls_Status = "Write Tag Failed - " & e.LastError

        End If

        lblRFTStatus.Text = ls_Status

        ' Runs on every outcome so the mode returns to Idle and repair is disabled.
        DoStopReWriteTag()


    End Sub

    Private Sub btnReadTagsStartStop_Click(ByVal sender As Object, e As EventArgs) Handles btnReadTagsStartStop.Click

        If AllowReadWrite() Then

            ' One button toggles the read: ReadTags stops it and Idle starts it. During
            ' TagInitialization the button is only disabled.
            Select Case m_runMode

                Case RunModes.ReadTags

                    DoStopReadTags()

                Case RunModes.TagInitialization

                    btnReadTagsStartStop.Enabled = False


                Case RunModes.Idle

                    DoStartReadTags()


            End Select

        End If


    End Sub

    Private Sub btnClearInventory_Click(sender As Object, e As EventArgs) Handles btnClearInventory.Click

        ' Clears only the list and count; a running read keeps going.
        lvwInventory.Items.Clear()
        mi_totalTags = 0
        lblReadTagCount.Text = mi_totalTags.ToString()

    End Sub

    Private Sub DoStartReadTags()

        If m_runMode = RunModes.Idle Then


            SetRunMode(RunModes.ReadTags)

            ' The fade timer runs at one-second ticks for as long as the mode is ReadTags.
            tmrInventoryColorUpdate.Interval = 1000
            tmrInventoryColorUpdate.Enabled = True

            m_rfidControl.StartReadTag(-1)

        End If

    End Sub

    Private Sub DoStopReadTags()

        If m_runMode = RunModes.ReadTags Then

            ' The timer stops before the reader is waited on, so no fade tick runs during the
            ' stop.
            tmrInventoryColorUpdate.Enabled = False

            m_rfidControl.StopReadTagWithWait(1500)
            SetRunMode(RunModes.Idle)

        End If

    End Sub

    Private Sub tmrInventoryColorUpdate_Tick(sender As Object, e As EventArgs) Handles tmrInventoryColorUpdate.Tick

        ' This will be for all the tags
        FadeInventoryItems()

    End Sub

    ''' <summary>
    ''' One button toggles the run: Idle starts it, and PaintRecodeTag stops it while keeping the
    ''' fields.
    ''' </summary>
    Private Sub btnFIStartProduction_Click(sender As Object, e As EventArgs) Handles btnFIStartProduction.Click

        If AllowReadWrite() Then

            Select Case m_runMode

                Case RunModes.Idle

                    DoStartFinishRecode()

                Case RunModes.PaintRecodeTag

                    DoStopFinishRecode(False)

            End Select

        End If

    End Sub

    Private Sub btnFIStopProduction_Click(sender As Object, e As EventArgs) Handles btnFIStopProduction.Click

        ' Uses the default of False, so the color and quantity stay for the next run.
        DoStopFinishRecode()

    End Sub

    ''' <summary>
    ''' Starts the process of recoding the tag.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DoStartFinishRecode()

        If m_runMode = RunModes.Idle Then

            ' Text that does not parse shows a message. A parsed value below 1, such as "0",
            ' returns silently with the mode still Idle.
            If Integer.TryParse(txtPaintQty.Text.Trim, m_requestedCount) Then

                If m_requestedCount >= 1 Then

                    m_completedCount = 0

                    ' Needs a selected color; UpdateStartProductionEnabled enables start only when
                    ' SelectedIndex is above -1.
                    mo_colorCode = cmbPaintColorCode.SelectedItem

                    ms_FIColorCode = mo_colorCode.Code

                    lblFIColor.Text = mo_colorCode.Data1.ToString
                    lblFIColor.BackColor = Color.Yellow

                    ' The return value is not checked; mo_ColorList is passed to the reader as it
                    ' comes back.
                    m_coreClient.GetByParentItemColor(ms_FIColorCode, mo_ColorList)

                    If cbPaintReasonCode.SelectedIndex > -1 Then

                        m_reasonCode = CType(cbPaintReasonCode.SelectedItem, Globals.CodeInfo).Code

                    Else

                        m_reasonCode = Nothing

                    End If

                    ' The config panel is locked for the run and unlocked by DoStopFinishRecode.
                    pnlPaintConfig.Enabled = False
                    SetRunMode(RunModes.PaintRecodeTag)

                    UpdateCountStatusLbl(lblPaintCountStatus)

                    lsvFITagList.Items.Clear()
                    btnFIStopProduction.Visible = True

                    PreventLCDScreenSavers(True)

                    ' The reader gets the color's items, the limit, the glaze and SPCCHR flags of
                    ' the color, and the un-recode checkbox.
                    m_rfidControl.StartFinishRecodeTag(mo_ColorList, m_requestedCount, mo_colorCode.IsGlaze, chkFIUnRecode.Checked, mo_colorCode.IsSPCCHR)

                End If

            Else


                BigMessageBox.Show("Paint quantity is invalid.")

            End If

        End If

    End Sub

    ''' <summary>
    ''' Ends the process of recoding the tag.  Cannot get a new tag without pressing this.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DoStopFinishRecode(Optional ByVal e_clearFields As Boolean = False)

        ' Only a running recode is stopped. With e_clearFields the color selection and status are
        ' cleared and the quantity is reset to "1".
        If m_runMode = RunModes.PaintRecodeTag Then

            pnlPaintConfig.Enabled = True

            m_rfidControl.StopWriteTagWithWait(1500)
            SetRunMode(RunModes.Idle)

            btnFIStopProduction.Visible = False

            lblFIColor.Text = ""

            lblFIColor.BackColor = SystemColors.Control

            If e_clearFields Then

                lblPaintCountStatus.Text = ""
                cmbPaintColorCode.SelectedIndex = -1
                cmbPaintColorCode.Refresh()
                mo_colorCode = Nothing
                txtPaintQty.Text = "1"

            End If

            cmbPaintColorCode.Focus()

        End If


    End Sub

    Private Sub UpdateStartProductionEnabled(ByVal ctrl As Control, ByVal isValid As Boolean)

        ' Start is enabled only if read and write are allowed, every validated control passes and
        ' a color is selected.
        btnFIStartProduction.Enabled = AllowReadWrite() AndAlso m_paintRecodeValidator.AllControlsAreValid() AndAlso cmbPaintColorCode.SelectedIndex > -1

    End Sub

    Private Sub OnFinishRecodeTagComplete(ByVal e As M5eControl.FinishActivity)

        If e.IsWrite Then

            ' Only write results are sent as observations; every result is still listed.
            SendTagObservation(e.TagObs)

        End If

        ' Rows are trimmed before the new one is added. With 52 rows, two are removed, leaving 50,
        ' and a new tag then makes 51.
        While lsvFITagList.Items.Count > MAX_FI_GRID_SIZE

            lsvFITagList.Items.RemoveAt(0)

        End While

        Dim lo_Tag As IAWCTag = e.TagObs.TagId
        Dim lvi As ListViewItem

        ' Rows are keyed by UniqueData through Name, so a tag seen again updates its own row
        ' instead of adding one.
        Dim li_ItemListIndex As Integer = lsvFITagList.Items.IndexOfKey(lo_Tag.UniqueData)

        If li_ItemListIndex = -1 Then

            lvi = New ListViewItem(New String() {lo_Tag.UniqueData, _
                                                     lo_Tag.ItemData, _
                                                     e.RSSI.ToString, _
                                                     "", _
                                                     ""})
            lvi.Name = lo_Tag.UniqueData

            lsvFITagList.Items.Add(lvi)
            lsvFITagList.TopItem = lvi

        Else

            lvi = lsvFITagList.Items(li_ItemListIndex)
            lvi.SubItems(3).Text = "NO DATA"   ' Batch
            lvi.SubItems(4).Text = lo_Tag.ItemData   ' Item # for hanger

        End If

        ' Only Repair observations advance the paint count. Other observation types are
        ' listed but never bring the run closer to its limit.
        Select Case e.TagObs.ObsType

            Case TagObservation.ObservationType.Repair
                m_completedCount += 1
                BeepAndCountPaintTag(True)
                UpdateCountStatusLbl(lblPaintCountStatus)

        End Select

        ' The start step only accepts a limit of 1 or more, so this ends the run once that many
        ' Repair observations have been counted. A quantity of 3 stops on the third.
        If m_requestedCount > 0 And m_completedCount >= m_requestedCount Then

            DoStopFinishRecode()

        End If

    End Sub

    Protected Function ValidatePaintColor(ByVal Ctrl As Control) As Boolean

        ' The empty check runs before trimming, so whitespace-only text reaches the pattern and
        ' fails there.
        If String.IsNullOrEmpty(Ctrl.Text) Then

            Return False

        End If

        Dim ls_ColorCode As String = Ctrl.Text.Trim

        ' The match is case-sensitive on the trimmed text: "A12345" passes, while "a12345" and
        ' "A1234" fail.
        If Regex.IsMatch(ls_ColorCode, "^[A-Z]\d{5}$") Then   ' Checks for 1 alpha character and 5 numeric digit

            ' Return pass/fail based on existence in the list of colors
            If md_colorInfos.ContainsKey(ls_ColorCode) Then

                ' A successful validation also replaces the current color as a side effect.
                mo_colorCode = md_colorInfos(ls_ColorCode)


                Return True

            Else

                Return False

            End If

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Runs three fetches. Each failure is logged and the rest still run. Base colors are added
    ''' first, glaze only flags entries already present, and SPCCHR adds new entries with the third
    ''' argument set to True. Returns False and warns when no color was loaded.
    ''' </summary>
    Private Function GetColorCodesFromMasterTable() As Boolean

        Dim lb_pastCurrentShift As Boolean = False
        Dim ldt_LastUpdateShiftTime As DateTime = Nothing

        ' The list is shared, so it is cleared before each load.
        md_colorInfos.Clear()

        Dim log_MasterItemRecord As List(Of MasterItemRecord) = Nothing

        ' Get the most up to date paint color information on startup
        If Not m_coreClient.GetColorsFromMasterTable(log_MasterItemRecord, lb_pastCurrentShift, ldt_LastUpdateShiftTime) Then

            AppLogger.LogMsg(LogLevel.Error, "Recode Station PopColorList -> Failed color fetch from Master table.")

        Else

            For Each lo_ColorItem As MasterItemRecord In log_MasterItemRecord

                ' Base entries without CodeData2 are skipped; CodeData2 becomes the first
                ' constructor argument and CodeData the second.
                If Not String.IsNullOrEmpty(lo_ColorItem.CodeData2) Then

                    md_colorInfos.Add(lo_ColorItem.Code, New Globals.CodeInfo(lo_ColorItem.CodeData2, lo_ColorItem.CodeData))

                End If

            Next

        End If

        ' Get the glaze colors
        Dim log_GlazeMasterItemRecord As List(Of MasterItemRecord) = Nothing
        If Not m_coreClient.GetGlazeColorsFromMasterTable(log_GlazeMasterItemRecord, lb_pastCurrentShift, ldt_LastUpdateShiftTime) Then

            AppLogger.LogMsg(LogLevel.Error, "Recode Station PopColorList -> Failed glaze color fetch from Master table.")

        Else

            For Each lo_ColorItem As MasterItemRecord In log_GlazeMasterItemRecord

                ' Glaze codes not already loaded are ignored. Because this runs before the SPCCHR
                ' pass, entries added there are never flagged as glaze here.
                If md_colorInfos.ContainsKey(lo_ColorItem.Code) Then

                    md_colorInfos(lo_ColorItem.Code).IsGlaze = True

                End If

            Next

        End If

        ' Get the SPCCHR colors
        Dim log_SPCCHRMasterItemRecord As List(Of MasterItemRecord) = Nothing
        If Not m_coreClient.GetSPCCHRColorsFromMasterTable(log_SPCCHRMasterItemRecord, lb_pastCurrentShift, ldt_LastUpdateShiftTime) Then

            AppLogger.LogMsg(LogLevel.Error, "Recode Station PopColorList -> Failed SPCCHR color fetch from Master table.")

        Else

            For Each lo_ColorItem As MasterItemRecord In log_SPCCHRMasterItemRecord

                If Not String.IsNullOrEmpty(lo_ColorItem.Code) Then

                    ' SortedList.Add throws when the key is already present, so a code loaded by
                    ' the base pass makes this line throw.
                    md_colorInfos.Add(lo_ColorItem.Code, New Globals.CodeInfo(lo_ColorItem.CodeData2, lo_ColorItem.CodeData, True))

                End If

            Next

        End If

        ' Check to see if there are any colors to choose from in the paint stations
        If md_colorInfos Is Nothing OrElse md_colorInfos.Count = 0 Then

            BigMessageBox.Show("Pay attention - No colors retrieved from the database!", "Color Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False

        Else

            ' Load all of the color codes to the dropdown box and sort them
            cmbPaintColorCode.Sorted = True
            cmbPaintColorCode.Items.Clear()
            cmbPaintColorCode.ResetText()

            ' Values come out in key order, but the combo is Sorted and orders the items by their
            ' display text.
            For Each lo_ColorItem As Globals.CodeInfo In md_colorInfos.Values

                cmbPaintColorCode.Items.Add(lo_ColorItem)

            Next

            Return True

        End If

    End Function

    ''' <summary>
    ''' Finds the shift start for CheckDateTime and returns True only when it is later than
    ''' CurStartShiftDateTime; an equal start returns False.
    ''' </summary>
    Protected Function IsPastCurrentShift(ByVal CheckDateTime As DateTime, ByVal CurStartShiftDateTime As DateTime) As Boolean

        Dim ldt_StartShift As DateTime
        Dim li_CurShift As Integer

        m_shiftManager.GetCurrentStartShiftDateTimeAndShift(CheckDateTime, ldt_StartShift, li_CurShift)

        If ldt_StartShift < CurStartShiftDateTime Then

            Dim ldt_NextStartShift As DateTime
            Dim li_NextShift As Integer

            m_shiftManager.GetNextStartShiftDateTimeAndShift(CheckDateTime, ldt_NextStartShift, li_NextShift)

        End If

        Return ldt_StartShift > CurStartShiftDateTime

    End Function

#Region " Employee and Bay "

    Private Sub btnEmployeeWriteTag_Click(sender As System.Object, e As EventArgs) Handles btnEmployeeWriteTag.Click

        If AllowReadWrite() Then

            ' Idle starts an employee write, and EmployeeTagInit cancels it.
            Select Case m_runMode

                Case RunModes.Idle

                    DoInitializeEmployeeTag()


                Case RunModes.EmployeeTagInit

                    DoExitInitializeEmployeeTag(True)

            End Select

        End If

    End Sub

    Private Sub DoInitializeEmployeeTag()

        If m_runMode = RunModes.Idle Then

            SetRunMode(RunModes.EmployeeTagInit)
            btnEmployeeWriteTag.Text = "Cancel"
            lblEmployeeStatus.BackColor = SystemColors.Control
            lblEmployeeStatus.Text = ""


            ' The tag is built from the badge number of the user currently on the badge reader.
            Dim lo_employee As New CALVENEXEmployee(m_badgeReader.CurrentUser.BadgeNumber)

            m_rfidControl.ClearWriteTagBuffer()
            m_rfidControl.StartWriteTag(1200, lo_employee)


        End If

    End Sub

    Private Sub DoExitInitializeEmployeeTag(ByVal ib_initTagNotStarted As Boolean)

        ' Only EmployeeTagInit is left; both the cancel click and the completion handler come
        ' here.
        If m_runMode = RunModes.EmployeeTagInit Then

            SetRunMode(RunModes.Idle)
            btnEmployeeWriteTag.Text = "Initiate Tag"
            btnEmployeeWriteTag.Focus()

        End If

    End Sub

    Private Sub DoWriteEmpCompleted(ByVal e As WriteTagRecord)

        Dim ls_Status As String = ""

        lblEmployeeStatus.BackColor = Color.LightPink

        ' TryCast makes a NewTag of any other type count as a missing tag on success.
        Dim lo_Employee As CALVENEXEmployee = TryCast(e.NewTag, CALVENEXEmployee)

        If e.IsSuccess Then

            If lo_Employee Is Nothing Then

                ls_Status = "Tag is Nothing in WriteTagError event."

            Else

                ls_Status = "Tag Created " & lo_Employee.ToString

                lblEmployeeStatus.BackColor = Color.PaleGreen

            End If

        Else

            ls_Status = "Write Tag Failed - " & e.LastError

        End If

        lblEmployeeStatus.Text = ls_Status

        DoExitInitializeEmployeeTag(False)


    End Sub

    Private Sub btnBayWriteTag_Click(sender As Object, e As EventArgs) Handles btnBayWriteTag.Click

        If AllowReadWrite() Then

            ' Idle starts a bay write, and BayTagInit cancels it.
            Select Case m_runMode

                Case RunModes.Idle

                    DoInitializeBayTag()


                Case RunModes.BayTagInit

                    DoExitInitializeBayTag(True)

            End Select

        End If

    End Sub

    Private Sub DoInitializeBayTag()

        If m_runMode = RunModes.Idle Then

            SetRunMode(RunModes.BayTagInit)
            btnBayWriteTag.Text = "Cancel"
            lblBayResult.BackColor = SystemColors.Control
            lblBayResult.Text = ""


            ' The bay tag is built from the parts CALVENEXBay gives for the typed text, with 0 as the
            ' last value.
            Dim lo_bay As New CALVENEXBay(txtBayNumber.Text)

            Dim lo_bayTag As New CALVENEXBayTag(lo_bay.Warehouse, lo_bay.Aisle, lo_bay.Bay, lo_bay.Shelf, lo_bay.Slot, 0)

            m_rfidControl.ClearWriteTagBuffer()
            m_rfidControl.StartWriteTag(1500, lo_bayTag)


        End If

    End Sub

    Private Sub DoExitInitializeBayTag(ByVal ib_initTagNotStarted As Boolean)

        ' The bay number text is cleared on both a cancel and a completion, so the next bay must
        ' be typed again.
        If m_runMode = RunModes.BayTagInit Then

            SetRunMode(RunModes.Idle)
            btnBayWriteTag.Text = "Initiate Tag"
            txtBayNumber.Text = Nothing
            txtBayNumber.Focus()

        End If

    End Sub

    Private Sub DoWriteBayCompleted(ByVal e As WriteTagRecord)

        Dim ls_Status As String = ""

        lblBayResult.BackColor = Color.LightPink

        ' TryCast makes a NewTag that is not a CALVENEXBayTag count as a missing tag on success.
        Dim lo_Bay As CALVENEXBayTag = TryCast(e.NewTag, CALVENEXBayTag)

        If e.IsSuccess Then

            If lo_Bay Is Nothing Then

                ls_Status = "Tag is Nothing in WriteTagError event."

            Else

                ls_Status = "Tag Created " & lo_Bay.ToString

                lblBayResult.BackColor = Color.PaleGreen

            End If

        Else

            ls_Status = "Write Tag Failed - " & e.LastError

        End If

        lblBayResult.Text = ls_Status

        DoExitInitializeBayTag(False)

    End Sub

#End Region

#Region " Menu Button "

    Private Sub btnMenu_Click(sender As Object, e As EventArgs) Handles btnMenu.Click

        ' The menu opens upward and to the right from the button's top-left corner on screen.
        cmsMenu.Show(btnMenu.PointToScreen(New Point(0, 0)), ToolStripDropDownDirection.AboveRight)

    End Sub

#End Region

End Class
