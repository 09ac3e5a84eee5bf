Imports RenleTro.Logger
Imports RenleTro.Windows.Forms
Imports RenleTro.CabineTRACK.CALVENEX

' The pieces of frmMain name one thing in several ways. Each name below is another name of the
' field or method that frmMain.vb (or the piece named) holds, so that the objects made in OnLoad
' are the ones every handler uses; then the constants and the few methods that stood nowhere.
Partial Public Class frmMain

#Region " Other names of one field "
    Private Property _runMode As RunModes ' another name of m_runMode
        Get
            Return m_runMode : End Get
        Set(value As RunModes)
            m_runMode = value : End Set
    End Property
    Private Property _rfidControl As M5eControl ' another name of m5eNetwork
        Get
            Return m5eNetwork : End Get
        Set(value As M5eControl)
            m5eNetwork = value : End Set
    End Property
    Private Property m_rfidControl As M5eControl ' another name of m5eNetwork
        Get
            Return m5eNetwork : End Get
        Set(value As M5eControl)
            m5eNetwork = value : End Set
    End Property
    Private Property _coreClient As CoreClientControl ' another name of m_calvenexClient
        Get
            Return m_calvenexClient : End Get
        Set(value As CoreClientControl)
            m_calvenexClient = value : End Set
    End Property
    Private Property m_coreClient As CoreClientControl ' another name of m_calvenexClient
        Get
            Return m_calvenexClient : End Get
        Set(value As CoreClientControl)
            m_calvenexClient = value : End Set
    End Property
    Private Property _badgeReader As BadgeControl ' another name of m_badgeReader
        Get
            Return m_badgeReader : End Get
        Set(value As BadgeControl)
            m_badgeReader = value : End Set
    End Property
    Private Property m_userSession As BadgeControl ' another name of m_badgeReader
        Get
            Return m_badgeReader : End Get
        Set(value As BadgeControl)
            m_badgeReader = value : End Set
    End Property
    Private Property _dbManager As DBManager ' another name of m_dbManager
        Get
            Return m_dbManager : End Get
        Set(value As DBManager)
            m_dbManager = value : End Set
    End Property
    Private Property _shiftManager As ShiftManager ' another name of m_daManager
        Get
            Return m_daManager : End Get
        Set(value As ShiftManager)
            m_daManager = value : End Set
    End Property
    Private Property m_shiftManager As ShiftManager ' another name of m_daManager
        Get
            Return m_daManager : End Get
        Set(value As ShiftManager)
            m_daManager = value : End Set
    End Property
    Private Property _tagManager As TagManager ' another name of m_tagManager
        Get
            Return m_tagManager : End Get
        Set(value As TagManager)
            m_tagManager = value : End Set
    End Property
    Private Property m_running_station_reply As StationLogOnReply ' another name of m_stationAccess
        Get
            Return m_stationAccess : End Get
        Set(value As StationLogOnReply)
            m_stationAccess = value : End Set
    End Property
    Private Property _currentTag As IAWCTag ' another name of m_currentTag
        Get
            Return m_currentTag : End Get
        Set(value As IAWCTag)
            m_currentTag = value : End Set
    End Property
    Private Property _recodeNewItemBase As RFIDItemBaseRecord ' another name of m_newItem
        Get
            Return m_newItem : End Get
        Set(value As RFIDItemBaseRecord)
            m_newItem = value : End Set
    End Property
    Private Property _initValidator As FormValidator ' another name of m_formValidator1
        Get
            Return m_formValidator1 : End Get
        Set(value As FormValidator)
            m_formValidator1 = value : End Set
    End Property
    Private Property _recodeValidator As FormValidator ' another name of m_formValidator2
        Get
            Return m_formValidator2 : End Get
        Set(value As FormValidator)
            m_formValidator2 = value : End Set
    End Property
    Private Property _paintRecodeValidator As FormValidator ' another name of m_formValidator3
        Get
            Return m_formValidator3 : End Get
        Set(value As FormValidator)
            m_formValidator3 = value : End Set
    End Property
    Private Property _repairRecodeValidator As FormValidator ' another name of m_formValidator4
        Get
            Return m_formValidator4 : End Get
        Set(value As FormValidator)
            m_formValidator4 = value : End Set
    End Property
    Private Property _killValidator As FormValidator ' another name of m_formValidator5
        Get
            Return m_formValidator5 : End Get
        Set(value As FormValidator)
            m_formValidator5 = value : End Set
    End Property
    Private Property _rewriteValidator As FormValidator ' another name of m_formValidator6
        Get
            Return m_formValidator6 : End Get
        Set(value As FormValidator)
            m_formValidator6 = value : End Set
    End Property
    Private Property _rewriteRecodeValidator As FormValidator ' another name of m_formValidator7
        Get
            Return m_formValidator7 : End Get
        Set(value As FormValidator)
            m_formValidator7 = value : End Set
    End Property
    Private Property _recodeQuantity As Integer ' another name of DPSW2eUcRf
        Get
            Return DPSW2eUcRf : End Get
        Set(value As Integer)
            DPSW2eUcRf = value : End Set
    End Property
    Private Property m_preselectRecordCount As Integer ' another name of DPSW2eUcRf
        Get
            Return DPSW2eUcRf : End Get
        Set(value As Integer)
            DPSW2eUcRf = value : End Set
    End Property
    Private Property _recodeCount As Integer ' another name of zJKWWsKxus
        Get
            Return zJKWWsKxus : End Get
        Set(value As Integer)
            zJKWWsKxus = value : End Set
    End Property
    Private Property m_currentRecordCount As Integer ' another name of zJKWWsKxus
        Get
            Return zJKWWsKxus : End Get
        Set(value As Integer)
            zJKWWsKxus = value : End Set
    End Property
    Private Property _reasonCode As String ' another name of hOC2cPBKjU
        Get
            Return hOC2cPBKjU : End Get
        Set(value As String)
            hOC2cPBKjU = value : End Set
    End Property
    Private Property m_reasonCode As String ' another name of hOC2cPBKjU
        Get
            Return hOC2cPBKjU : End Get
        Set(value As String)
            hOC2cPBKjU = value : End Set
    End Property
    Private Property m_comment As String ' another name of UpHWiV0LkE
        Get
            Return UpHWiV0LkE : End Get
        Set(value As String)
            UpHWiV0LkE = value : End Set
    End Property
    Private Shared Property m_dictReasonCodeLookup As SortedList(Of String, Globals.CodeInfo) ' another name of m_recodeReasonCodes
        Get
            Return m_recodeReasonCodes : End Get
        Set(value As SortedList(Of String, Globals.CodeInfo))
            m_recodeReasonCodes = value : End Set
    End Property
    Private dtPaintDate As DateTime        ' start of the shift the paint count belongs to
    Private shiftDate As Integer           ' that shift's number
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

#Region " Other names of one method "
    Private Sub DoChangeToRunMode(ByVal newMode As RunModes)
        SetRunMode(newMode)
    End Sub
    Private Sub InitializeToolMode(ByVal selectedButton As Button)
        SetRunMode(selectedButton)
    End Sub
    Private Function InitialChecks() As Boolean
        Return AllowReadWrite
    End Function
    Private Function ReaderIsReady() As Boolean
        Return AllowReadWrite
    End Function
    Private Function IsRFIDReaderInitialized() As Boolean
        Return AllowReadWrite
    End Function
    Private Function IsReaderConnected() As Boolean
        Return AllowReadWrite
    End Function
    Private Function IsAmbientRFIDControl() As Boolean
        Return AllowReadWrite
    End Function
    Private Sub RefreshReadMode(ByVal writeInProgress As Boolean)
        SetEnableWriteTag(writeInProgress)
    End Sub
    Private Sub UpdateNextTagId()
        UpdateUI()
    End Sub
    Private Sub UpdateCountStatus(ByVal lbl As Label)
        UpdateCountStatusLbl(lbl)
    End Sub
    Private Sub SendTagObservation(ByVal tag As IAWCTag, ByVal obsType As TagObservation.ObservationType)
        SendAddBoxTagObservation(tag, obsType)
    End Sub
    Private Sub AddObservation(ByVal tag As IAWCTag, ByVal obsType As TagObservation.ObservationType)
        SendAddBoxTagObservation(tag, obsType)
    End Sub
#End Region

#Region " Methods called but written nowhere "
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
    Private Sub Beep1_Tick(ByVal beepNow As Boolean)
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
