Imports RenleTro.Logger
Imports RenleTro.Windows.Forms

Partial Public Class frmMain

#Region " Paint Shift Count "
    Private dtPaintDate As DateTime        ' start of the shift the paint count belongs to
    Private shiftNum As Integer            ' that shift's number
    Private shiftPaintCount As Integer     ' tags painted in that shift
#End Region

#Region " Constants "
    Private Const CORE_CLIENT_RECODE_REASON_CODE_TABLE As String = "RECODE" ' master table record type of the reason codes
    Private Const MULTI_TAG_MESSAGE As String = "(More than one tag read)"
    Private Const NO_TAG_MESSAGE As String = "(NA - No record)"
    Private Const ITEMNUMBER_REGEX As String = "^[A-Z0-9][A-Z0-9-]{0,12}$" ' an item base: 1-13 upper-case letters, digits, dashes
    Private Const ITEMNUMBER_CALVENEX_REGEX As String = "^[0-9]{2}[A-Z][A-Z0-9-]{0,12}$" ' a label's two digits before an item base
    Private Const FILLER_ITEM_NUMBER As String = "FILLER"
    ' Substitution reason codes, numbered as DoCheckSubstitutionCode numbers its cases.
    Private Const CHK_SUB_CODE_EQUIPMENTAL_SUBSTITUTE As String = "0"
    Private Const CHK_SUB_CODE_STYLE_DIFFERENT As String = "1"
    Private Const CHK_SUB_CODE_SIZE_DIFFERENT As String = "2"
    Private Const CHK_SUB_CODE_ASSORTMENT_BUNDLE_STYLE_DIFFERENT As String = "3"
    Private Const CHK_SUB_CODE_FILLER_MATERIAL_USE_DIFFERENT As String = "4"
    Private Const CHK_SUB_CODE_FILLER_MATERIAL_TYPE_DIFFERENT As String = "5"
    Private Const CHK_SUB_CODE_SPECIES_DIFFERENT As String = "6"
    Private Const CHK_SUB_CODE_FINISH_DIFFERENT As String = "7"
    Private Const CHK_SUB_CODE_EXT_COLOR_DIFF As String = "8"
    Private Const CHK_SUB_CODE_GRAIN_DIFFERS As String = "9"
#End Region

#Region " Helpers "
    ''' <summary>
    ''' Loads a mode's reason codes. The master table groups them under the names HandleLogOut
    ''' reloads them by, so the mode's group is kept on mnuInstalledResource for that.
    ''' </summary>
    Private Sub LoadModeReasonCodes(ByVal cbox As ComboBox, ByVal mode As String)
        Select Case mode
            Case "Recode" : mnuInstalledResource.Tag = "Inventory Control"
            Case "Kill" : mnuInstalledResource.Tag = "Kill Tag"
            Case "Initialize" : mnuInstalledResource.Tag = "Initialize Tags"
            Case "RepairTag" : mnuInstalledResource.Tag = "Repair Finish"
            Case "PaintRecode" : mnuInstalledResource.Tag = "Paint Recode"
        End Select
        PopulateRecodeReasonCodes(cbox, CStr(mnuInstalledResource.Tag))
    End Sub

    ''' <summary>Fills the reason boxes from the shared lists (empty until a mode loads them from the host).</summary>
    Private Sub LoadReasonCodes()
        cbRecodeReasonCode.Items.Clear()
        For Each c As Globals.CodeInfo In m_recodeReasonCodes.Values : cbRecodeReasonCode.Items.Add(c) : Next
        cbInitReasonCode.Items.Clear()
        For Each c As Globals.CodeInfo In m_initializeReasonCodes.Values : cbInitReasonCode.Items.Add(c) : Next
    End Sub

    ''' <summary>Fills the colour box from the shared colour list (loaded from the host when Paint is chosen).</summary>
    Private Sub LoadPaintColorCodes()
        cmbPaintColorCode.Items.Clear()
        For Each c As Globals.CodeInfo In md_colorInfos.Values : cmbPaintColorCode.Items.Add(c) : Next
    End Sub

    Private Sub ShowKillInProgress()
        lblKillMessage.Text = "Killing tag..."
        lblKillMessage.ForeColor = Color.Black
    End Sub

    ''' <summary>A finish tag was recoded: beeps and adds it to the shift's paint count (LogPaintTag keeps it in the settings).</summary>
    Private Sub BeepAndCountPaintTag(ByVal beepNow As Boolean)
        If beepNow Then Beep()
        LogPaintTag(beepNow)
    End Sub

    ''' <summary>Nothing to do here: the display's power settings belong to the desktop (no Windows calls under Mono).</summary>
    Private Sub PreventLCDScreenSavers(ByVal prevent As Boolean)
    End Sub

    ''' <summary>Logged out: the window loses its border (kiosk); the control box follows the second flag.</summary>
    Private Sub ToggleFormBorder(ByVal showBorder As Boolean, ByVal showControlBox As Boolean)
        Me.FormBorderStyle = If(showBorder, FormBorderStyle.FixedDialog, FormBorderStyle.None)
        Me.ControlBox = showControlBox
    End Sub

    Private Sub LogIfShiftStaffingSet()
        AppLogger.LogMsg(LogLevel.Debug, "Shift start times before Options: {0}, {1}, {2}", App.Configuration.Shift1StartTime, App.Configuration.Shift2StartTime, App.Configuration.Shift3StartTime)
    End Sub

    ''' <summary>After Options: the duplicate-tag disable state is shown, and warned of while it holds.</summary>
    Private Sub PopupWarningIfRequired()
        lblTagInitDisabled.Visible = App.Configuration.InDuplicateTagDisableState
        If App.Configuration.InDuplicateTagDisableState Then
            BigMessageBox.Show("Tag initialization stays suspended after a duplicate tag.", "Duplicate Tag", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
#End Region

End Class
