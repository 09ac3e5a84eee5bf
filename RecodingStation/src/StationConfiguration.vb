''' <summary>
''' Holds the recoding station's persisted settings as properties of a Westwind AppConfiguration
''' subclass. These cover window placement, reader and host connection values, SQL connection
''' details, tag field bytes, shift and serial bookkeeping, the badge reader, and the product
''' warning popup criteria. The constructor calls SetDefaults, so every instance starts with the
''' values from the Default region. OnCreateDefaultProvider makes sure the common application data
''' folder exists and points the base class at an XML file there. It also names the properties the
''' provider stores encrypted. The base class reads and writes the public properties through that
''' provider.
''' </summary>
Public Class StationConfiguration
    Inherits Westwind.Utilities.Configuration.AppConfiguration

#Region "Custom Configuration Sections"
    Friend Const custom_configuration_section As String = "RecodingStation"
#End Region

#Region "Default Values"
    ''' <summary>
    ''' Point is a structure and cannot be declared Const, so this default lives in a ReadOnly field
    ''' instead.
    ''' </summary>
    Private ReadOnly DefaultLocation As New Point(0, 0)
    Private ReadOnly DefaultWindowState As FormWindowState = FormWindowState.Normal

    Private Const DefaultVerboseLoggingEnabled As Boolean = False
    ''' <summary>
    ''' These four opaque strings are copied unchanged into the InstalledResourceCode properties by
    ''' SetDefaults, and nothing in this class interprets them.
    ''' </summary>
    Private Const DefaultInstalledResourceCode As String = "YFDOY+S85nZMs0ysUftE0Q=="
    Private Const DefaultInstalledResourceCode2 As String = "eEU1sEcLvDlGk85CqnYw0A=="
    Private Const DefaultInstalledResourceCode3 As String = "3pGPbqLpR57Z2BqBR9uuPQ=="
    Private Const DefaultInstalledResourceCode4 As String = "47P1ZhXR5fJgjS8RMKfvVA=="
    Private Const DefaultRG900_SerialNumber As String = ""
    Private Const DefaultRG900_Antenna As Byte = 1
    Private Const DefaultRG900_TxPower_dBm As Double = 21
    Private Const DefaultHostIPAdrs As String = "127.0.0.1"
    Private Const DefaultHostPort As Integer = 14230
    Private Const DefaultStationName As String = ""
    Private Const DefaultCoreEndPointName As String = "netTCP_RP"
    Private Const DefaultSQLDataSource As String = "10.0.36.1\SQLExpress"
    Private Const DefaultSQLSnapshotInitialCatalog As String = "CALVENEXSnapshot"
    Private Const DefaultSQLCabineTRACKInitialCatalog As String = "CabineTRACK"
    Private Const DefaultSQLIntegratedSecurity As Boolean = False
    Private Const DefaultSQLUser As String = "CabTrk09"
    Private Const DefaultSQLPassword As String = "SQL_PASSWORD_PLACEHOLDER"

    Private Const DefaultCALVENEX96_FilterValue As Byte = 0
    Private Const DefaultCALVENEX96_MfrCode As Byte = 1
    Private Const DefaultCALVENEX96_PlantCode As Byte = 0
    Private Const DefaultCALVENEX96_StationId As Byte = 0

    Private Const DefaultLastShiftNum As Integer = 0
    ''' <summary>
    ''' UInt16 limits the stored serial number to the range 0 to 65535.
    ''' </summary>
    Private Const DefaultLastSerialNumber As UInt16 = 0

    ''' <summary>
    ''' TimeSpan cannot be Const, so the shift starts are parsed into ReadOnly fields; "4:30" reads
    ''' as hours and minutes, giving 04:30:00, and "16:00" gives 16:00:00.
    ''' </summary>
    Private ReadOnly DefaultShift1StartTime As TimeSpan = TimeSpan.Parse("0:00")
    Private ReadOnly DefaultShift2StartTime As TimeSpan = TimeSpan.Parse("4:30")
    Private ReadOnly DefaultShift3StartTime As TimeSpan = TimeSpan.Parse("16:00")

    Private Const DefaultLastItemNumber As String = ""
    Private Const DefaultLastPaintShiftNum As Integer = 0
    Private Const DefaultLastPaintShiftCount As Integer = 0

    Private Const DefaultBadgeReaderComPort As String = "COM1"
    Private Const DefaultBadgeReaderIsUSB As Boolean = False
    ''' <summary>
    ''' In hh:mm:ss form "00:15:00" parses as fifteen minutes.
    ''' </summary>
    Private ReadOnly DefaultInactivityTimeout As TimeSpan = TimeSpan.Parse("00:15:00")

    Private Const DefaultRecodeReasonRequired As Boolean = True
    Private Const DefaultDuplicateTagWarnAndDisable As Boolean = True
    Private Const DefaultInDuplicateTagDisableState As Boolean = False
    Private Const DefaultMultiTagScanning As Boolean = False

    Private Const DefaultHelpScreenLink As String = ""

    Private Const DefaultCW_InsertCharacteristicEnabled As Boolean = False
    Private Const DefaultCW_InsertCharacteristicLogic As Boolean = False
    ''' <summary>
    ''' A String Const may be Nothing, so each criteria default is a null reference rather than an
    ''' empty string.
    ''' </summary>
    Private Const DefaultCW_InsertCharacteristicCriteria As String = Nothing

    Private Const DefaultCW_SubType1Enabled As Boolean = False
    Private Const DefaultCW_SubType1Logic As Boolean = False
    Private Const DefaultCW_SubType1Criteria As String = Nothing

    Private Const DefaultCW_SubType2Enabled As Boolean = False
    Private Const DefaultCW_SubType2Logic As Boolean = False
    Private Const DefaultCW_SubType2Criteria As String = Nothing

    Private Const DefaultCW_ProductGroupEnabled As Boolean = False
    Private Const DefaultCW_ProductGroupLogic As Boolean = False
    Private Const DefaultCW_ProductGroupCriteria As String = Nothing

    Private Const DefaultCW_WarningMessage As String = "Warning, Product description does not meet expected requirements, please review!"
#End Region

#Region "Custom Configuration Properties"
    Public Property Location As Point
    Public Property WindowState As FormWindowState

    Public Property VerboseLoggingEnabled As Boolean
    Public Property InstalledResourceCode As String
    Public Property InstalledResourceCode2 As String
    Public Property InstalledResourceCode3 As String
    Public Property InstalledResourceCode4 As String
    Public Property RG900_SerialNumber As String
    ''' <summary>
    ''' Byte holds 0 to 255, and the default antenna is 1.
    ''' </summary>
    Public Property RG900_Antenna As Byte
    Public Property RG900_TxPower_dBm As Double
    Public Property CoreEndPointName As String
    Public Property HostIPAdrs As String
    Public Property HostPort As Integer
    Public Property StationName As String
    Public Property SQLDataSource As String
    Public Property SQLSnapshotInitialCatalog As String
    Public Property SQLCabineTRACKInitialCatalog As String
    Public Property SQLIntegratedSecurity As Boolean
    Public Property SQLUser As String
    ''' <summary>
    ''' SQLPassword is the property matched by the encryption list in OnCreateDefaultProvider, so
    ''' the provider is given its value to encrypt in the file.
    ''' </summary>
    Public Property SQLPassword As String

    ''' <summary>
    ''' These four tag fields are Bytes, each limited to 0 to 255.
    ''' </summary>
    Public Property CALVENEX96_FilterValue As Byte
    Public Property CALVENEX96_MfrCode As Byte
    Public Property CALVENEX96_PlantCode As Byte
    Public Property CALVENEX96_StationId As Byte

    ''' <summary>
    ''' Shift bookkeeping is kept in these properties, so the provider persists it along with the
    ''' fixed settings.
    ''' </summary>
    Public Property LastStartShiftDateTime As Date
    Public Property LastShiftNum As Integer
    Public Property LastSerialNumber As UInt16

    Public Property Shift1StartTime As TimeSpan
    Public Property Shift2StartTime As TimeSpan
    Public Property Shift3StartTime As TimeSpan

    Public Property LastItemNumber As String

    Public Property LastPaintStartShiftDateTime As Date
    Public Property LastPaintShiftNum As Integer
    Public Property LastPaintShiftCount As Integer

    Public Property BadgeReaderComPort As String
    Public Property BadgeReaderIsUSB As Boolean
    Public Property InactivityTimeout As TimeSpan

    Public Property RecodeReasonRequired As Boolean
    Public Property DuplicateTagWarnAndDisable As Boolean
    ''' <summary>
    ''' This holds a state flag rather than a preference, and SetDefaults clears it to False.
    ''' </summary>
    Public Property InDuplicateTagDisableState As Boolean
    Public Property MultiTagScanning As Boolean

    'Help Screen Forcus
    Public Property HelpScreenLink As String

    'Warning Popup Feature
    Public Property CW_InsertCharacteristicEnabled As Boolean
    ''' <summary>
    ''' Each warning check has the same three members: an enable flag, a Logic flag and a criteria
    ''' string, all cleared together by SetDefaults.
    ''' </summary>
    Public Property CW_InsertCharacteristicLogic As Boolean
    Public Property CW_InsertCharacteristicCriteria As String

    Public Property CW_SubType1Enabled As Boolean
    Public Property CW_SubType1Logic As Boolean
    Public Property CW_SubType1Criteria As String

    Public Property CW_SubType2Enabled As Boolean
    Public Property CW_SubType2Logic As Boolean
    Public Property CW_SubType2Criteria As String

    Public Property CW_ProductGroupEnabled As Boolean
    Public Property CW_ProductGroupLogic As Boolean
    Public Property CW_ProductGroupCriteria As String

    Public Property CW_WarningMessage As String

#End Region

#Region "Configuration Class Implementation"

    ''' <summary>
    ''' Applying defaults in the constructor means an instance built before any file is read still
    ''' has usable values in every property set by SetDefaults.
    ''' </summary>
    Public Sub New()
        SetDefaults()
    End Sub

    ' *** Override to always turn to local config file - optional
    Protected Overrides Function OnCreateDefaultProvider(sectionName As String, configData As Object) As Westwind.Utilities.Configuration.IConfigurationProvider

        ' The provider is typed on this class so it creates and fills StationConfiguration
        ' instances.
        Dim config As New Westwind.Utilities.Configuration.ConfigurationFileConfigurationProvider(Of StationConfiguration)()

        ' The folder is created before the path is built because writing the file into a missing
        ' directory would fail.
        If Not IO.Directory.Exists(Globals.GetCommonAppDataPath) Then
            IO.Directory.CreateDirectory(Globals.GetCommonAppDataPath)
        End If

        ' The section name chosen by the base class is passed through unchanged.
        config.ConfigurationSection = sectionName
        ' The file sits in the common application data folder, so every user of the machine shares
        ' one StationConfig.xml.
        config.ConfigurationFile = IO.Path.Combine(Globals.GetCommonAppDataPath, "StationConfig.xml")

        ' This key is used for every property named in PropertiesToEncrypt.
        config.EncryptionKey = "ENCRYPTION_KEY_PLACEHOLDER"
        ' The three names are split on the bar and kept only if reflection finds a public property
        ' of that name. Among the properties declared in this class, only SQLPassword matches, so
        ' the joined list is "SQLPassword" unless a base type exposes one of the other two.
        config.PropertiesToEncrypt = String.Join(",", "CabinePassword|SQLPassword|CALVENEX96_LegacyMode".Split("|"c).Where(Function(n) GetType(StationConfiguration).GetProperty(n) IsNot Nothing))

        Return config
    End Function

    ''' <summary>
    ''' This method should set all properties to their default startup values
    ''' </summary>
    Public Sub SetDefaults()

        ' These assignments match the Default constants and fields, so changing a default means
        ' editing the constant and checking the literal assignments below.
        Location = DefaultLocation
        WindowState = DefaultWindowState

        InstalledResourceCode = DefaultInstalledResourceCode
        InstalledResourceCode2 = DefaultInstalledResourceCode2
        InstalledResourceCode3 = DefaultInstalledResourceCode3
        InstalledResourceCode4 = DefaultInstalledResourceCode4

        ' Literals stand in here for the matching constants, for example 1 for the antenna, so the
        ' two must be kept equal by hand.
        RG900_SerialNumber = ""
        RG900_Antenna = 1
        RG900_TxPower_dBm = DefaultRG900_TxPower_dBm

        CALVENEX96_FilterValue = 0
        CALVENEX96_MfrCode = 1
        CALVENEX96_PlantCode = 0
        CALVENEX96_StationId = 0

        ' Assigning Nothing to a Date gives Date.MinValue, and to the Integer and UInt16 below it
        ' gives 0, the same as their constants.
        LastStartShiftDateTime = Nothing
        LastShiftNum = Nothing
        LastSerialNumber = Nothing

        ' The three shift starts default to midnight, 04:30 and 16:00 of the day.
        Shift1StartTime = DefaultShift1StartTime
        Shift2StartTime = DefaultShift2StartTime
        Shift3StartTime = DefaultShift3StartTime

        HostIPAdrs = DefaultHostIPAdrs
        HostPort = DefaultHostPort
        StationName = ""

        LastItemNumber = ""

        BadgeReaderComPort = DefaultBadgeReaderComPort
        BadgeReaderIsUSB = False
        CoreEndPointName = DefaultCoreEndPointName

        SQLDataSource = DefaultSQLDataSource
        SQLSnapshotInitialCatalog = DefaultSQLSnapshotInitialCatalog
        SQLCabineTRACKInitialCatalog = DefaultSQLCabineTRACKInitialCatalog
        SQLIntegratedSecurity = False
        SQLUser = DefaultSQLUser
        ' The password default is kept in the configuration object in plain form, and only the
        ' provider's file copy is encrypted.
        SQLPassword = DefaultSQLPassword

        InactivityTimeout = DefaultInactivityTimeout


        VerboseLoggingEnabled = False
        LastPaintStartShiftDateTime = Nothing
        LastPaintShiftNum = 0
        LastPaintShiftCount = 0

        ' By default a recode reason is required and duplicate tags warn and disable, with the
        ' disabled state itself starting off.
        RecodeReasonRequired = True
        DuplicateTagWarnAndDisable = True
        InDuplicateTagDisableState = False

        HelpScreenLink = ""
        MultiTagScanning = False

        'Warning Popup Feature
        CW_InsertCharacteristicEnabled = False
        CW_InsertCharacteristicLogic = False
        CW_InsertCharacteristicCriteria = Nothing

        CW_SubType1Enabled = False
        CW_SubType1Logic = False
        CW_SubType1Criteria = Nothing

        CW_SubType2Enabled = False
        CW_SubType2Logic = False
        CW_SubType2Criteria = Nothing

        ' Every warning check starts disabled with no criteria, and the message text defaults to
        ' the generic review warning in DefaultCW_WarningMessage.
        CW_ProductGroupEnabled = False
        CW_ProductGroupLogic = False
        CW_ProductGroupCriteria = Nothing

        'Warning Popup
        CW_WarningMessage = DefaultCW_WarningMessage

    End Sub

#End Region

End Class
