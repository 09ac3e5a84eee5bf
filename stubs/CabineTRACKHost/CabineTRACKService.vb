' Part of the stand-in for the plant's host (see Program.vb): the CabineTRACK data service, the
' ICabineTRACKData contract of the 002 library served on net.tcp, every operation done on HostDb.
Imports System.Globalization
Imports System.Reflection
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports RenleTro.CabineTRACK.CALVENEX

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class CabineTRACKService
    Implements ICabineTRACKData

    Private Const ItemColumns As String = "SELECT * FROM RFIDItemBase"

    ''' <summary>
    ''' Serves the contract at both addresses the station uses (HostControl and CoreClientControl);
    ''' the station's tag encodings are registered so that an observation gives its tag's unique id.
    ''' </summary>
    Public Shared Function Open(ByVal Address As String, ByVal Port As Integer) As ServiceHost
        CALVENEX128Factory.Register() : CALVENEX96Factory.Register() : CALVENEXPlacardFactory.Register()
        CALVENEXEmployeeFactory.Register() : CALVENEXBayTagFactory.Register()
        Dim Host As New ServiceHost(New CabineTRACKService())
        Dim Binding As New NetTcpBinding(SecurityMode.None) With {.MaxReceivedMessageSize = 16 * 1024 * 1024}
        For Each Path As String In {"CabineTRACKData", "CabineTRACK/CabineTRACKData"}
            Host.AddServiceEndpoint(GetType(ICabineTRACKData), Binding, String.Format("net.tcp://{0}:{1}/{2}", Address, Port, Path))
        Next
        ' Mono's ServiceHost.Open leaves an ambient transaction on its thread, which SqlClient
        ' connections there would enlist in; so it opens on a thread of its own.
        Dim Opener As New Threading.Thread(AddressOf Host.Open)
        Opener.Start()
        Opener.Join()
        Return Host
    End Function

    ''' <summary>One statement with the arguments as @p0, @p1, ...; its first result.</summary>
    Private Shared Function Q(ByVal Sql As String, ByVal ParamArray Args() As Object) As DbResult
        Dim Params As New Dictionary(Of String, Object)
        For i As Integer = 0 To Args.Length - 1
            Params("@p" & i) = Args(i)
        Next
        Return HostDb.Execute(Sql, Params)(0)
    End Function

    ''' <summary>
    ''' The caller's station row (StationId, Name, Description, IPAddress, StationAlias,
    ''' PlantCode) by its address, or Nothing. Mono's net.tcp does not give the caller's address;
    ''' then the address the caller reached the host by stands for it (the same on 127.0.0.1).
    ''' </summary>
    Private Shared Function CallerStation(ByRef Address As String) As Object()
        Dim Props As MessageProperties = OperationContext.Current.IncomingMessageProperties
        If Props.ContainsKey(RemoteEndpointMessageProperty.Name) Then
            Address = CType(Props(RemoteEndpointMessageProperty.Name), RemoteEndpointMessageProperty).Address
        Else
            Address = OperationContext.Current.IncomingMessageHeaders.To.Host
        End If
        Dim r As DbResult = Q("SELECT StationId, Name, Description, IPAddress, StationAlias, PlantCode FROM Station WHERE IPAddress = @p0", Address)
        Return If(r.Rows.Count = 0, Nothing, r.Rows(0))
    End Function

    ''' <summary>A new T with the public fields named like the result's columns filled from a row.</summary>
    Private Shared Function Fill(Of T As New)(ByVal r As DbResult, ByVal Row() As Object) As T
        Dim Obj As New T
        For c As Integer = 0 To r.Names.Count - 1
            Dim f As FieldInfo = GetType(T).GetField(r.Names(c), BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If f IsNot Nothing AndAlso Not IsDBNull(Row(c)) Then f.SetValue(Obj, Convert.ChangeType(Row(c), f.FieldType, CultureInfo.InvariantCulture))
        Next
        Return Obj
    End Function

    Public Function GetVersion() As String Implements ICabineTRACKData.GetVersion
        Return CStr(Q("SELECT Value FROM HostInfo WHERE Name = 'Version'").Rows(0)(0))
    End Function

    Public Function StationLogOn_v2() As StationLogOnReply Implements ICabineTRACKData.StationLogOn_v2
        Dim Address As String = Nothing
        Dim s() As Object = CallerStation(Address)
        If s Is Nothing Then Return New StationLogOnReply(ErrorCode.NotAuthorized, "Unknown station " & Address)
        Q("UPDATE Station SET LoggedOn = 1 WHERE StationId = @p0", s(0))
        Return New StationLogOnReply With {.StationId = CInt(s(0)), .Name = CStr(s(1)), .Description = CStr(s(2)), .IPAddress = CStr(s(3)), .StationAlias = CStr(s(4)), .PlantCode = CInt(s(5))}
    End Function

    Public Function StationLogOn() As StationReply Implements ICabineTRACKData.StationLogOn
        Dim r As StationLogOnReply = StationLogOn_v2()
        If r.IsError Then Return New StationReply(r.ErrMsg)
        Return New StationReply(r.Name, r.Description, r.IPAddress, r.StationAlias)
    End Function

    Public Function StationLogOff() As StationReply Implements ICabineTRACKData.StationLogOff
        Dim Address As String = Nothing
        Dim s() As Object = CallerStation(Address)
        If s Is Nothing Then Return New StationReply("Unknown station " & Address)
        Q("UPDATE Station SET LoggedOn = 0 WHERE StationId = @p0", s(0))
        Return New StationReply(CStr(s(1)), CStr(s(2)), CStr(s(3)), CStr(s(4)))
    End Function

    Public Function SetStationStatus_v2(ByVal Status As ClientStatus) As StationReply_v2 Implements ICabineTRACKData.SetStationStatus_v2
        Dim Address As String = Nothing
        Dim s() As Object = CallerStation(Address)
        If s Is Nothing Then Return New StationReply_v2(ErrorCode.NotAuthorized, "Unknown station " & Address)
        Q("UPDATE Station SET StatusTime = @p1, UpTime = @p2, IsEnabled = @p3, IsRunning = @p4, ReaderOnLine = @p5, SoftwareVersion = @p6, FirmwareVersion = @p7 WHERE StationId = @p0",
          s(0), Date.Now, Status.UpTime.ToString(), Status.IsEnabled, Status.IsRunning, Status.ReaderOnLine, Status.SoftwareVersion, Status.FirmwareVersion)
        Return New StationReply_v2()
    End Function

    Public Function SetStationStatus(ByVal UpTime As TimeSpan, ByVal IsEnabled As Boolean, ByVal IsRunning As Boolean, ByVal ReaderOnLine As Boolean) As StationReply Implements ICabineTRACKData.SetStationStatus
        Return New StationReply(SetStationStatus_v2(New ClientStatus(UpTime, IsEnabled, IsRunning, ReaderOnLine, Nothing)))
    End Function

    ''' <summary>
    ''' Stores the observation and its sub-codes under the tag's unique id (the EPC text when it
    ''' does not parse). An Initialize observation of a tag that already has one is refused as
    ''' DuplicateTagProduced.
    ''' </summary>
    Public Function LogTagObservation_v2(ByVal TagObs As TagObservation) As StationReply_v2 Implements ICabineTRACKData.LogTagObservation_v2
        Dim Address As String = Nothing
        If CallerStation(Address) Is Nothing Then Return New StationReply_v2(ErrorCode.NotAuthorized, "Unknown station " & Address)
        Dim Id As String = If(TagObs.TagId IsNot Nothing, TagObs.TagId.UniqueId.ToString(), TagObs.EPCData)
        Dim Type As String = TagObservation.ObservationTypeToString(TagObs.ObsType)
        If TagObs.ObsType = TagObservation.ObservationType.Initialize AndAlso
           CLng(Q("SELECT COUNT(*) FROM TagObservation WHERE TagUniqueId = @p0 AND ObservationType = @p1", Id, Type).Rows(0)(0)) > 0 Then
            Return New StationReply_v2(ErrorCode.DuplicateTagProduced, "Tag " & Id & " was initialized before")
        End If
        Dim RecordId As Object = Q("INSERT INTO TagObservation (TagUniqueId, Timestamp, EPCData, AreaName, ReaderId, Antenna, ObservationType, GroupId, Location, UserId, LocationCode, DefectCode, Comment, RecodeDeterminesScrapStatus, Code3, Code4) " &
            "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15); SELECT last_insert_rowid()",
            Id, TagObs.Timestamp, TagObs.EPCData, TagObs.StationName, TagObs.ReaderId, TagObs.Antenna, Type, TagObs.GroupId, TagObs.Location, TagObs.UserId,
            TagObs.LocationCode, TagObs.DefectCode, TagObs.Comment, TagObs.ProviderBasedScrap, TagObs.Code3, TagObs.Code4).Rows(0)(0)
        If TagObs.SubCodes IsNot Nothing Then
            For Each Sc As TagObservation.CALVENEXCodeFlag In TagObs.SubCodes
                Q("INSERT INTO TagObservationSubCode (RecordId, Code1, Code2, Flag1) VALUES (@p0, @p1, @p2, @p3)", RecordId, Sc.Code1, Sc.Code2, Sc.Flag1)
            Next
        End If
        Return New StationReply_v2()
    End Function

    Public Function LogTagObservation(ByVal TagObs As TagObservation) As StationReply Implements ICabineTRACKData.LogTagObservation
        Return New StationReply(LogTagObservation_v2(TagObs))
    End Function

    Public Function GetTagRepairCount(ByVal TagUniqueId As ULong) As Integer Implements ICabineTRACKData.GetTagRepairCount
        Return CInt(Q("SELECT COUNT(*) FROM TagObservation WHERE TagUniqueId = @p0 AND ObservationType = @p1",
                      TagUniqueId.ToString(), TagObservation.ObservationTypeToString(TagObservation.ObservationType.Repair)).Rows(0)(0))
    End Function

    ''' <summary>Nothing when the item base is not in the item master.</summary>
    Public Function GetItemBaseRecord(ByVal ItemBase As String) As RFIDItemBaseRecord Implements ICabineTRACKData.GetItemBaseRecord
        Dim r As DbResult = Q(ItemColumns & " WHERE ItemBase = @p0", ItemBase)
        Return If(r.Rows.Count = 0, Nothing, Fill(Of RFIDItemBaseRecord)(r, r.Rows(0)))
    End Function

    Public Function GetItemBaseTable() As ItemBaseTable Implements ICabineTRACKData.GetItemBaseTable
        Dim r As DbResult = Q(ItemColumns & " ORDER BY ItemBase")
        Dim Table As New ItemBaseTable
        Table.ItemBaseMasterList.AddRange(r.Rows.Select(Function(Row) Fill(Of RFIDItemBaseRecord)(r, Row)))
        Return Table
    End Function

    Public Function GetAllItemBaseNumbers() As List(Of String) Implements ICabineTRACKData.GetAllItemBaseNumbers
        Return Q("SELECT ItemBase FROM RFIDItemBase ORDER BY ItemBase").Rows.Select(Function(Row) CStr(Row(0))).ToList()
    End Function

    ''' <summary>The pallet's items, each with the painted parent of its colour; NotFound for an empty pallet.</summary>
    Public Function GetGlazePalletByPalletID(ByVal PalletID As String) As GlazePalletListResponse Implements ICabineTRACKData.GetGlazePalletByPalletID
        Dim r As DbResult = Q("SELECT l.PalletID, l.ItemBase, l.Color, l.OrderNo, l.Quantity, IFNULL(p.ParentItemBase, '') AS ParentItemBase, l.BaseLength AS Length, l.BaseWidth AS Width, " &
                              "l.Style, l.ProductGroup, l.ModularDetailCharacteristics, l.ProcessCode FROM moItemLoc l LEFT JOIN PaintedItemStructure p " &
                              "ON p.ComponentItemBase = l.ItemBase AND p.ParentItemColor = l.Color WHERE l.PalletID = @p0 ORDER BY l.ItemBase", PalletID)
        If r.Rows.Count = 0 Then Return New GlazePalletListResponse(ErrorCode.NotFound, "Unknown pallet " & PalletID)
        Dim Reply As New GlazePalletListResponse
        Reply.GlazePalletList.AddRange(r.Rows.Select(Function(Row) Fill(Of GlazePalletItemRecord)(r, Row)))
        Return Reply
    End Function
End Class
