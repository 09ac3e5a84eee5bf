Imports System.IO
Imports System.Threading
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN
Imports Xunit

Public Class LibraryTests

    Private Shared Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "librarytests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    Private Shared Function Obs(ByVal Station As String, ByVal Type As TagObservation.ObservationType) As TagObservation
        Return New TagObservation(#1/2/2026 3:04:05 AM#, "", Station, 1, 2, Type) With {.GroupId = "G1", .Comment = "c"}
    End Function

    <Fact>
    Public Sub StoreGivesObservationsOldestFirstUntilDeleted()
        Dim Store As New TagObservationStore(NewDir())
        Store.Open()
        CALVENEX128Factory.Register()
        Dim Tag As New CALVENEX128(FilterValues.Component, ProcessCodes.NoMark, "DR1530MPL", 1, 1, 1, #1/2/2026#, 1, 7)
        Dim First As TagObservation = Obs("RC1", TagObservation.ObservationType.Repair)
        First.TagId = Tag
        First.SubCodes = New List(Of TagObservation.CALVENEXCodeFlag) From {New TagObservation.CALVENEXCodeFlag("DMG", "R1", True)}
        Store.Append(First)
        Store.Append(Obs("RC2", TagObservation.ObservationType.Kill))
        Assert.Equal(2, Store.TagObservationCount)
        Assert.True(Store.TagsAvailable.WaitOne(0))

        Dim Id As Integer, Got As TagObservation = Nothing
        Assert.True(Store.GetOldest(Id, Got))
        Assert.Equal("RC1", Got.StationName)
        Assert.Equal(TagObservation.ObservationType.Repair, Got.ObsType)
        Assert.Equal(First.Timestamp, Got.Timestamp)
        Assert.Equal(Tag.GetHexStringFull(), Got.EPCData)
        Assert.Equal("R1", Got.SubCodes.Single().Code2)
        Store.DeleteTagObservation(Id)

        Assert.True(Store.GetOldest(Id, Got))
        Assert.Equal("RC2", Got.StationName)
        Assert.Empty(Got.SubCodes)
        Store.DeleteTagObservation(Id)
        Assert.True(Store.IsEmpty)
        Assert.False(Store.TagsAvailable.WaitOne(0))
        Assert.False(Store.GetOldest(Id, Got))
        Store.Close()
    End Sub

    <Fact>
    Public Sub StoreKeepsItsRowsAcrossRunsButSetsAsideAnotherVersion()
        Dim Dir As String = NewDir()
        Dim Store As New TagObservationStore(Dir)
        Store.Open()
        Store.Append(Obs("RC1", TagObservation.ObservationType.Scrap))
        Store.Close()
        Store.Open()
        Assert.Equal(1, Store.TagObservationCount)
        Store.Close()

        File.WriteAllText(Path.Combine(Dir, "DBVersion.txt"), "1.1")
        Store = New TagObservationStore(Dir)
        Store.Open()
        Assert.True(Store.IsEmpty)
        Assert.True(File.Exists(Path.Combine(Dir, "TagObservationStoreCALVENEX-1.1.sdf.bak")))
        Assert.Equal("1.2", File.ReadAllLines(Path.Combine(Dir, "DBVersion.txt"))(0))
        Store.Close()
    End Sub

    <Fact>
    Public Sub TagObservationComesBackFromXmlAsAHostMessage()
        Dim Sent As TagObservation = Obs("RC1", TagObservation.ObservationType.Initialized)
        Sent.EPCData = "not a tag"
        Sent.SubCodes = New List(Of TagObservation.CALVENEXCodeFlag) From {New TagObservation.CALVENEXCodeFlag("A", "B", True)}
        Dim Back As TagObservation = TryCast(HostMessage.XmlDeserialize(Sent.XmlSerialize()), TagObservation)
        Assert.NotNull(Back)
        Assert.Equal(Sent.ToString(), Back.ToString())
        Assert.Equal(TagObservation.ObservationType.Initialize, Back.ObsType)
        Assert.Equal("B", Back.SubCodes.Single().Code2)
        Assert.Null(HostMessage.TryXmlDeserialize("<Other />"))
    End Sub

    <Theory>
    <InlineData(ErrorCode.Success, False, False)>
    <InlineData(ErrorCode.NoResponse, True, False)>
    <InlineData(ErrorCode.ServerTimeoutError, True, True)>
    Public Sub RepliesTellErrorsAndTransmissionErrors(ByVal Code As ErrorCode, ByVal IsError As Boolean, ByVal IsTxError As Boolean)
        Dim Reply As New StationReply_v2(Code, "m")
        Assert.Equal(IsError, Reply.IsError)
        Assert.Equal(IsTxError, Reply.IsTxError)
        Assert.Equal(IsError, New StationReply(Reply).IsError)
        Reply.ClearError()
        Assert.False(Reply.IsError)
    End Sub

End Class
