' Declares the fields of the main form's designer-generated partial class: the controls for the
' recode, init, paint, repair, kill and rewrite panels, the tag grid and the help link; the
' anchored regular expressions for tag codes and employee badge fields; shared sorted tables of
' reason and color codes; and per-form state for the reader, badge, database and shift objects.
' Each operation gets its own FormValidator field, and each tag-handling area keeps its own
' current-item fields.
Imports RenleTro.Windows.Forms
Imports RenleTro.RFID.ThingMagic.C1G2
Imports RenleTro.CabineTRACK.CALVENEX


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets the form's handlers bind to these controls through Handles clauses, and
    ''' Friend exposes them to other code in the same assembly.
    ''' </summary>
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cmbPaintColorCode As System.Windows.Forms.ComboBox
    Friend WithEvents cbPaintReasonCode As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cbRecodeReasonCode As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents cbInitReasonCode As System.Windows.Forms.ComboBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents cbRepairReasonCode As System.Windows.Forms.ComboBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents cbKillReasonCode As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents pnlRecodeConfig As System.Windows.Forms.Panel
    Friend WithEvents pnlInitConfig As System.Windows.Forms.Panel
    Friend WithEvents pnlPaintConfig As System.Windows.Forms.Panel
    Friend WithEvents lblTagDataValue As System.Windows.Forms.Label
    Friend WithEvents lblTagInitDisabled As System.Windows.Forms.Label
    Friend WithEvents tbpRewrite As System.Windows.Forms.TabPage
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents lblRWMessage As System.Windows.Forms.Label
    Friend WithEvents lblRWResult As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents btnRWStartStop As System.Windows.Forms.Button
    Friend WithEvents btnRWScanTag As System.Windows.Forms.Button
    Friend WithEvents btnMenuRewrite As System.Windows.Forms.Button
    Friend WithEvents pnlRWWriting As System.Windows.Forms.Panel
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents lblRWItemNumDescription As System.Windows.Forms.Label
    Friend WithEvents txtRWItemNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblRWReasonCode As System.Windows.Forms.Label
    Friend WithEvents cbRWSubstitutionCode As System.Windows.Forms.CheckBox
    Friend WithEvents txtRWQuantity As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lblRWCountStatus As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents lsvRWRecords As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents lblRWCurrentItemNumDescription As System.Windows.Forms.Label
    Friend WithEvents txtRWCurrentItemNumber As System.Windows.Forms.TextBox
    Friend WithEvents llbHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents dgvTags As System.Windows.Forms.DataGridView
    Friend WithEvents btnEnableMultiKill As System.Windows.Forms.Button
    ''' <summary>
    ''' The grid has four columns: a selection checkbox, the tag EPC text, a combo box for choosing
    ''' a code, and a status text.
    ''' </summary>
    Friend WithEvents colSelected As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colTagEPC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCode As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewTextBoxColumn


    'Regular Expressions for determining valid CALVENEX tag codes
    Private Const conCALVENEXCodeType1 As String = "^[A-Z][0-9]{7,12}$" 'Legacy CALVENEX tag code; 8-13 char string
    ''' <summary>
    ''' This is the type 1 pattern with two leading digits, so "12P0012345" matches it but not type
    ''' 1, because ^ and $ anchor the whole string.
    ''' </summary>
    Private Const conCALVENEXCodeType2 As String = "^[0-9]{2}[A-Z][0-9]{7,12}$" 'Aisle tag code; 10-15 char string
    ''' <summary>
    ''' Only W, X, T or P may start the code. "P0012345" matches but "A0012345" does not, though
    ''' conCALVENEXCodeType1 accepts both.
    ''' </summary>
    Private Const conCALVENEXCodeType1New As String = "^[WXTP][0-9]{7,12}$" 'Legacy CALVENEX tag code; 8-13 char string
    ''' <summary>
    ''' This is conCALVENEXCodeType1New with two leading digits: "05W0012345" matches, but
    ''' "05A0012345" does not.
    ''' </summary>
    Private Const conCALVENEXCodeType2New As String = "^[0-9]{2}[WXTP][0-9]{7,12}$" 'Aisle tag code; 10-15 char string
    ''' <summary>
    ''' This pattern is the same as conCALVENEXCodeType1, so any uppercase letter is accepted as the
    ''' prefix.
    ''' </summary>
    Private Const conCALVENEXCodeType3New As String = "^[A-Z][0-9]{7,12}$" 'Legacy CALVENEX tag code; 8-13 char string
    ''' <summary>
    ''' This pattern is the same as conCALVENEXCodeType2, so any uppercase letter is accepted after
    ''' the two leading digits.
    ''' </summary>
    Private Const conCALVENEXCodeType4New As String = "^[0-9]{2}[A-Z][0-9]{7,12}$" 'Aisle tag code; 10-15 char string

    'Employee tag enums
    Private Const conEmployeeCodeType As String = "^[A-Z]{1,4}$" '1-4 uppercase alpha characters
    ''' <summary>
    ''' Because the alternation is anchored at both ends, only the exact strings "OF" or "MF" pass;
    ''' "OFX" fails.
    ''' </summary>
    Private Const conEmployeeTypeCode As String = "^(OF|MF)$" 'Office or Manufacturing
    ''' <summary>
    ''' Anchoring means a prefix such as "WE" fails, while "WERR" and "WERL" match whole and are not
    ''' read as "WER" plus a letter.
    ''' </summary>
    Private Const conEmployeeShareCode As String = "^(WER|BER|WERR|WERL)$" 'Middle, bottom, top right, top left
    Private Const conEmployeeInitialVolume As String = "^BUTT$" 'Butt

    ''' <summary>
    ''' Shared fields hold one copy for every frmMain instance. SortedList keeps its entries ordered
    ''' by key and throws ArgumentException when Add is given a duplicate key.
    ''' </summary>
    Private Shared s_reasonCodes As SortedList(Of String, Globals.CodeInfo)
    Private Shared s_colorCodes As SortedList(Of String, Globals.CodeInfo)

    Private m_epc As String

    ''' <summary>
    ''' Each form operation has its own validator, so checking one tab's inputs does not affect
    ''' another tab's.
    ''' </summary>
    Private m_initValidator As FormValidator
    Private m_recodeValidator As FormValidator
    Private m_paintRecodeValidator As FormValidator
    Private m_repairValidator As FormValidator
    Private m_killValidator As FormValidator
    Private m_bayTagValidator As FormValidator
    Private m_rewriteValidator As FormValidator

    ''' <summary>
    ''' These are the reader, core-client, badge and database objects used by the form; each is
    ''' Nothing until assigned.
    ''' </summary>
    Private m_rfidControl As M5eControl
    Private m_coreClient As CoreClientControl
    Private m_badgeReader As BadgeControl
    Private m_dbManager As DBManager

    Private m_stationAccess As StationLogOnReply            'The log on result for the station

    ''' <summary>
    ''' The run mode and flag start as the enum's zero value and False until set.
    ''' </summary>
    Private m_runMode As RunModes
    Private m_runFlag As Boolean

    ''' <summary>
    ''' Without WithEvents this button cannot be wired with a Handles clause, so its events need
    ''' AddHandler.
    ''' </summary>
    Private btnQuit As System.Windows.Forms.Button

#Region "Declarations - Tag Repair"
    Private m_tagRepairToFinish As Globals.FinishTagRepair
    Private m_enteredItemNumber As String

    ''' <summary>
    ''' Antenna and power settings are plain Integers and stay 0 until assigned.
    ''' </summary>
    Private m_selectedAntenna As Integer
    Private m_searchPower As Integer
    Private m_writePower As Integer

#End Region

#Region "Declarations - Tag Writing"
    ''' <summary>
    ''' The tag currently being worked on is held apart from the full list of tags in m_rfidTags.
    ''' </summary>
    Private m_currentRFIDTag As RFIDTag
    Private m_rfidTags As List(Of RFIDTag)

    ''' <summary>
    ''' Holds a reference to a row of a DataGridView, not a copy of its values.
    ''' </summary>
    Private m_selectedRow As DataGridViewRow

#End Region

#Region "Declarations - Calvenex Tag Observations"
    ''' <summary>
    ''' The new and old item records are kept side by side for the current tag.
    ''' </summary>
    Private m_newItem As RFIDItemBaseRecord
    Private m_currentTag As IAWCTag
    Private m_oldItem As RFIDItemBaseRecord
#End Region

#Region "Declarations - Tag Initializing"
    Private m_shiftManager As ShiftManager
    Private m_tagManager As TagManager
#End Region

#Region "Declarations - Paint"
    ''' <summary>
    ''' Sets a size limit of 50 next to the paint list.
    ''' </summary>
    Private Const conMaxListSize As Integer = 50
    Private m_paintList As List(Of PaintedItemRecord)
    ''' <summary>
    ''' A DateTime field starts at DateTime.MinValue until a scan time is stored.
    ''' </summary>
    Private m_lastScanTime As DateTime
    Private m_paintColorCode As Globals.CodeInfo
    ''' <summary>
    ''' The two paint counters both start at zero.
    ''' </summary>
    Private m_paintCount As Integer
    Private m_paintTotalCount As Integer
#End Region

End Class
