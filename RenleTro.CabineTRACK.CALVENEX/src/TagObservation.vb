' Models one RFID tag read as a host message: when it happened, which reader and antenna saw it,
' at which station, what kind of event it was, plus optional location, defect and comment fields.
' The raw tag text and its parsed encoding live in two fields that the EPCData and TagId setters
' keep paired, so setting either one rewrites the other. Members carry explicit data-contract
' orders, and XML text goes through a shared helper. Observation types convert to and from display
' strings through two matching Select blocks.
Imports System.Security.Permissions
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports RenleTro.RFID
Imports RenleTro.RFID.TDSReader
Imports RenleTro.RFID.EPCglobal.TDS

''' <summary>
''' Represents a RFID Observation from a tag
''' </summary>
<Serializable()> _
<DataContract()> _
<DebuggerDisplay("{ToString(),nq}")> _
<CLSCompliant(False)> _
Public Class TagObservation
    Inherits HostMessage
    ''' <summary>
    ''' The values are fixed explicitly. Write sits at the largest Int32 value, apart from the
    ''' others, and although it is marked obsolete the string helpers below still convert it both
    ''' ways.
    ''' </summary>
    Public Enum ObservationType
        Unknown = 0
        Initialize = 1
        FailedTag = 2
        Visibility = 3
        PreFinishIn = 4
        Modified = 5
        Scrap = 6
        Repair = 7
        LongTermRepair = 8
        Kill = 9
        CycleCount = 10
        SAP = 11
        <Obsolete()> Write = &H7FFFFFFF
    End Enum

    ''' <summary>
    ''' A public parameterless constructor is needed by serializers that create the object first and
    ''' then fill its members.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <exclude />
    Public Sub New(ByVal Timestamp As DateTime, ByVal EPCData As String, ByVal StationName As String, ByVal ReaderId As Integer, _
                   ByVal Antenna As Integer, ByVal ObsType As ObservationType)
        ' EPCData is assigned through its property setter, so the string is parsed here and TagId
        ' is filled when parsing succeeds.
        Me.Timestamp = Timestamp
        Me.EPCData = EPCData
        Me.StationName = StationName
        Me.ReaderId = ReaderId
        Me.Antenna = Antenna
        Me.ObsType = ObsType
    End Sub

    ''' <exclude />
    Public Sub New(ByVal Timestamp As DateTime, ByVal TagId As EPCEncoding, ByVal StationName As String, ByVal ReaderId As Integer, _
                   ByVal Antenna As Integer, ByVal ObsType As ObservationType)
        Me.Timestamp = Timestamp
        ' Going through the TagId setter makes EPCData the encoding's full hex string, keeping the
        ' two in step.
        Me.TagId = TagId
        Me.StationName = StationName
        Me.ReaderId = ReaderId
        Me.Antenna = Antenna
        Me.ObsType = ObsType
    End Sub

    ''' <exclude />
    Public Sub New(ByVal Timestamp As DateTime, ByVal TagId As IAWCTag, ByVal StationName As String, ByVal ReaderId As Integer, _
                   ByVal Antenna As Integer, ByVal ObsType As ObservationType)
        Me.Timestamp = Timestamp
        ' This is also stored through the TagId setter, so EPCData is derived from it in the same
        ' way as in the overload above.
        Me.TagId = TagId
        Me.StationName = StationName
        Me.ReaderId = ReaderId
        Me.Antenna = Antenna
        Me.ObsType = ObsType
    End Sub

    ''' <summary>
    ''' RecordId is neither a data member nor in the XML, so it does not travel with the message,
    ''' and Clone leaves it at zero.
    ''' </summary>
    <XmlIgnore()> Public RecordId As Long

    <DataMember(IsRequired:=True, Order:=0)> _
    Public Timestamp As DateTime
    ' Hex representation of RAW Tag data including null padding
    ' The actual tag ID can be found in TagId.TagId
    Protected mEPCData As String


    <DataMember(IsRequired:=True, Order:=1)> _
    Public Property EPCData() As String
        Get
            Return mEPCData
        End Get
        Set(ByVal value As String)
            ' TagId is cleared first, which also clears mEPCData. Because TagId is a property
            ' passed ByRef, the parse result is copied back through its setter. On success
            ' mEPCData becomes the encoding's own hex, which may differ in form from the input. On
            ' failure TagId ends up empty and the raw text is kept as given, so "XYZ" gives TagId
            ' Nothing and EPCData "XYZ".
            If value IsNot Nothing Then
                TagId = Nothing
                If Not EPCEncodingFactory.TryParse(value, TagId) Then
                    mEPCData = value
                End If
            Else
                mEPCData = Nothing
                mTagId = Nothing
            End If
        End Set
    End Property

    Protected mTagId As EPCEncoding

    ''' <summary>
    ''' Both fields are always set or cleared together here, so a parsed tag and its hex text never
    ''' disagree after this setter runs.
    ''' </summary>
    <XmlIgnore()> Public Property TagId() As EPCEncoding
        Get
            Return mTagId
        End Get
        Set(ByVal value As EPCEncoding)
            If value IsNot Nothing Then
                mTagId = value
                mEPCData = mTagId.GetHexStringFull
            Else
                mTagId = Nothing
                mEPCData = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' This returns Nothing when there is no parsed tag or the encoding is neither CALVENEX type.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property CALVENEXTag() As IAWCTag
        Get
            ' Each branch tests the runtime type of the parsed encoding and returns it through the
            ' matching typed property. Any other encoding type, or no parsed tag at all, falls
            ' through to Nothing.
            If TypeOf (TagId) Is CALVENEX96 Then
                Return CALVENEX96Tag
            ElseIf TypeOf (TagId) Is CALVENEX128 Then
                Return CALVENEX128Tag
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' TryCast gives Nothing rather than throwing when the tag is missing or is of another
    ''' encoding.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property CALVENEX96Tag() As CALVENEX96
        Get
            Return TryCast(TagId, CALVENEX96)
        End Get
    End Property
    <XmlIgnore()> Public ReadOnly Property CALVENEX128Tag() As CALVENEX128
        Get
            Return TryCast(TagId, CALVENEX128)
        End Get
    End Property

    ''' <summary>
    ''' The getter writes the encoding's ToString text. The setter parses straight into mTagId
    ''' without going through the TagId setter, so mEPCData keeps whatever value it had before.
    ''' </summary>
    <XmlElement("TagId")> _
    Protected Property XmlTagId As String
        Get
            Return mTagId.ToString
        End Get
        Set(value As String)
            mTagId = Nothing
            EPCEncodingFactory.TryParse(value, mTagId)
        End Set
    End Property

    <DataMember(IsRequired:=True, Order:=2)> _
    Public StationName As String

    ''' <summary>
    ''' A parsed tag is shown as its tag URI. When parsing failed, or nothing was set, the raw hex
    ''' text is returned instead, which may be Nothing.
    ''' </summary>
    Public ReadOnly Property TagAsString As String
        Get
            If mTagId IsNot Nothing Then
                Return mTagId.GetTagUriString
            Else
                Return mEPCData
            End If
        End Get
    End Property

    <DataMember(IsRequired:=True, Order:=3)> _
    Public ReaderId As Integer

    <DataMember(IsRequired:=True, Order:=4)> _
    Public Antenna As Integer

    <DataMember(IsRequired:=True, Order:=5)> _
    Public ObsType As ObservationType

    ''' <summary>
    ''' GroupId and Location are required data members like the fields above, while the members that
    ''' follow are optional.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=6)> _
    Public GroupId As String
    <DataMember(IsRequired:=True, Order:=7)> _
    Public Location As String
    ''' <summary>
    ''' Optional user ID.
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=8)> _
    Public UserId As String
    ''' <summary>
    ''' Optional Location Code
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=9)> _
    Public LocationCode As String
    ''' <summary>
    ''' Optional Defect Code
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=10)> _
    Public DefectCode As String
    ''' <summary>
    ''' Optional Provider Based Scrap
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=11)> _
    Public ProviderBasedScrap As Boolean
    ''' <summary>
    ''' Optional Comment
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=12)> _
    Public Comment As String
    ''' <summary>
    ''' Optional Code3
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=13)> _
    Public Code3 As String
    ''' <summary>
    ''' Optional Code4
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=14)> _
    Public Code4 As String
    ''' <summary>
    ''' Optional Sub-Codes
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=15)> _
    Public SubCodes As List(Of CALVENEXCodeFlag)

    ''' <summary>
    ''' Converts an Observation Type to a string
    ''' </summary>
    ''' <param name="ObsType">Type to convert to string</param>
    ''' <returns>Observation Type String</returns>
    Public Shared Function ObservationTypeToString(ByVal ObsType As ObservationType) As String
        ' Every named type except Write has its own case. Write is only caught inside Case Else,
        ' so Unknown and any number outside the enum both produce "Unknown".
        Select Case ObsType
            Case ObservationType.LongTermRepair
                Return "Long Term Repair"
            Case ObservationType.Kill
                Return "Kill"
            Case ObservationType.CycleCount
                Return "Cycle Count"
            Case ObservationType.SAP
                Return "SAP"
            Case ObservationType.Initialize
                Return "Initialized"
            Case ObservationType.FailedTag
                Return "Failed Tag"
            Case ObservationType.PreFinishIn
                Return "Pre-FIN In"
            Case ObservationType.Visibility
                Return "Visibility Scan"
            Case ObservationType.Modified
                Return "Modified"
            Case ObservationType.Scrap
                Return "Scrap"
            Case ObservationType.Repair
                Return "Repair"
            Case Else
                If ObsType = ObservationType.Write Then
                    Return "Write"
                Else
                    Return "Unknown"
                End If
        End Select
    End Function

    ''' <summary>
    ''' Observation Type as a string
    ''' </summary>
    Public ReadOnly Property ObsTypeAsString() As String
        Get
            Return ObservationTypeToString(ObsType)
        End Get
    End Property

    ''' <summary>
    ''' Sets Observation Type based on a string
    ''' </summary>
    ''' <param name="value">Observation Type String</param>
    Public Sub SetObsType(ByVal value As String)
        ' The strings must exactly match those returned by ObservationTypeToString, so converting
        ' a type to text and back gives the same type. Any other text, including Nothing, sets
        ' Unknown.
        Select Case value
            Case "Initialized"
                ObsType = ObservationType.Initialize
            Case "Failed Tag"
                ObsType = ObservationType.FailedTag
            Case "Visibility Scan"
                ObsType = ObservationType.Visibility
            Case "Pre-FIN In"
                ObsType = ObservationType.PreFinishIn
            Case "Modified"
                ObsType = ObservationType.Modified
            Case "Scrap"
                ObsType = ObservationType.Scrap
            Case "Repair"
                ObsType = ObservationType.Repair
            Case "Long Term Repair"
                ObsType = ObservationType.LongTermRepair
            Case "Kill"
                ObsType = ObservationType.Kill
            Case "Cycle Count"
                ObsType = ObservationType.CycleCount
            Case "SAP"
                ObsType = ObservationType.SAP
            Case "Write"
                ObsType = ObservationType.Write
            Case Else
                ObsType = ObservationType.Unknown
        End Select
    End Sub

    ''' <summary>
    ''' This is a shallow copy: the tag encoding and the CALVENEXCodeFlag items are shared with the
    ''' original. RecordId is not copied.
    ''' </summary>
    Public Function Clone() As TagObservation
        ' The fields are copied directly rather than through the EPCData and TagId setters, so the
        ' tag is not parsed again and the hex text stays as it was.
        Dim ret As New TagObservation
        ret.Timestamp = Timestamp
        ret.mEPCData = mEPCData
        ret.mTagId = mTagId
        ret.StationName = StationName
        ret.ReaderId = ReaderId
        ret.Antenna = Antenna
        ret.ObsType = ObsType
        ret.Location = Location
        ret.UserId = UserId
        ret.LocationCode = LocationCode
        ret.DefectCode = DefectCode
        ret.GroupId = GroupId
        ret.ProviderBasedScrap = ProviderBasedScrap
        ret.Comment = Comment
        ret.Code3 = Code3
        ret.Code4 = Code4
        ' A new list is made only when the source has items, so an empty source list leaves
        ' SubCodes as Nothing in the copy.
        If SubCodes IsNot Nothing AndAlso SubCodes.Count > 0 Then
            ret.SubCodes = New List(Of CALVENEXCodeFlag)
            ret.SubCodes.AddRange(SubCodes)
        End If
        Return ret
    End Function


    Public Overrides Function XmlSerialize() As String
        ' Serialization is handed to the shared XML helper, which works on this instance's public
        ' members.
        Return Utility.XmlHelper.XmlSerialize(Me)
    End Function

    ''' <summary>
    ''' This is the counterpart of XmlSerialize. Any failure to parse is left to the helper.
    ''' </summary>
    Public Shared Function Deserialize(ByVal XmlText As String) As TagObservation
        Return Utility.XmlHelper.XmlDeserialize(Of TagObservation)(XmlText)
    End Function

    Public Overrides Function ToString() As String
        ' The tag is shown through TagAsString, so an unparsed tag appears as its raw hex text.
        ' ObsType is printed with its enum name, not the display string.
        Return [String].Format("Timestamp: {0}, Tag: {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}", Timestamp, TagAsString, StationName, ReaderId, Antenna, ObsType, Location, UserId, GroupId)
    End Function

    ''' <summary>
    ''' One entry in the SubCodes list: two code strings plus a flag. Its required members are
    ''' ordered like those of the outer class.
    ''' </summary>
    <DataContract(), Serializable(), CLSCompliant(False)> _
    <DebuggerDisplay("{ToString(),nq}")> _
    Public Class CALVENEXCodeFlag
        Public Sub New()

        End Sub
        ''' <summary>
        ''' The values are stored as given, with no checking of the codes.
        ''' </summary>
        Public Sub New(ByVal Code1 As String, ByVal Code2 As String, ByVal Flag1 As Boolean)
            Me.Code1 = Code1
            Me.Code2 = Code2
            Me.Flag1 = Flag1
        End Sub
        <DataMember(IsRequired:=True, Order:=0)> _
        Public Code1 As String
        <DataMember(IsRequired:=True, Order:=1)> _
        Public Code2 As String
        <DataMember(IsRequired:=True, Order:=2)> _
        Public Flag1 As Boolean
    End Class
End Class
