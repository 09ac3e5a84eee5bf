Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Net
Imports System.ServiceModel
Imports CabineTRACKHost
Imports Recoding_Station
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN
Imports Xunit

''' <summary>
''' The station's own host code (PaintedItemLookup, DBManager, CoreClientControl) against the
''' plant host stand-in, started once for these tests on free ports over a new database.
''' </summary>
Public Class HostTests
    ''' <summary>
    ''' Ports and folder are picked once per class and shared by every test in it.
    ''' </summary>
    Private Shared ReadOnly SqlPort As Integer = FreePort()
    Private Shared ReadOnly WcfPort As Integer = FreePort()
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "hosttests-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' The shared constructor runs once, before the first test uses the class. The database is
    ''' opened and seeded before the SQL and WCF servers start serving it.
    ''' </summary>
    Shared Sub New()
        Directory.CreateDirectory(Dir)
        HostDb.Open(Path.Combine(Dir, "host.db"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Seed.sql"))
        Call New TdsServer(IPAddress.Loopback, SqlPort).Start()
        CabineTRACKService.Open("127.0.0.1", WcfPort)
        OwnSettings(Path.Combine(Dir, "StationConfig.xml"))
    End Sub

    Private Shared Function SqlConnectString(ByVal Port As Integer) As String
        ' The port is a parameter so a test can aim the same string at a free port where nothing
        ' listens.
        Return String.Format("Data Source=127.0.0.1,{0};Initial Catalog=CALVENEXSnapshot;User ID=station;Password=pw", Port)
    End Function

    <Fact>
    Public Sub LookupsAskTheHostFirstAndTheCopiedCacheWhenItIsDown()
        Dim Lookup As New PaintedItemLookup(SqlConnectString(SqlPort), Path.Combine(Dir, "cache"))
        Dim User As CALVENEXUser = Nothing, FromHost As Boolean, Stamp As Date
        ' With the host reachable, the lookup answers from it, shown by FromHost.
        Assert.True(Lookup.LookupUser("1001", User, FromHost, Stamp))
        Assert.True(FromHost)
        Assert.Equal("Pat Miller", User.EmployeeName)
        Assert.False(Lookup.LookupUser("9999", User, FromHost, Stamp))
        ' An unknown badge returns False and leaves the stamp at Date.MinValue.
        Assert.Equal(Date.MinValue, Stamp)

        Dim Item As RFIDItemBaseRecord = Nothing, Code As Byte
        Assert.True(Lookup.LookupRFIDItemBasePlusProcCode("DR1530MPLC", Item, Code, FromHost, Stamp))
        Assert.Equal(3, Code)
        Assert.Equal(0.75D, Item.Thickness)
        Dim Colors As List(Of MasterItemRecord) = Nothing
        Assert.True(Lookup.GetColorsFromMasterTable(Colors, FromHost, Stamp))
        ' The expected display strings are "code=name" pairs in this order.
        Assert.Equal({"CH=Cherry", "ES=Espresso", "NT=Natural"}, Colors.Select(Function(c) c.DisplayString()))

        ' The host tables are copied into the cache folder first. Pointing the connection at an
        ' unused port then makes the host unreachable, so the lookup must answer from the copy and
        ' report FromHost False.
        Assert.True(Lookup.CopyHostTable())
        Lookup.CoreSqlConnectString = SqlConnectString(FreePort())
        Assert.True(Lookup.LookupRFIDItemBase("DF0630OAK", Item, FromHost, Stamp))
        Assert.False(FromHost)
        Assert.Equal("Drawer front 6x30 oak", Item.Description)
    End Sub

    ''' <summary>A lookup on a cache copied once and then changed by Sql, as a later run finds it.</summary>
    Private Shared Function CacheChangedBy(ByVal Sql As String) As PaintedItemLookup
        ' A new folder per call, so each test changes a cache no other test uses.
        Dim Cache As String = Path.Combine(Dir, Guid.NewGuid().ToString("N"))
        Assert.True(New PaintedItemLookup(SqlConnectString(SqlPort), Cache).CopyHostTable())
        ' The copied cache file is opened directly and changed, as a later run would find it.
        Using cn As New SqlCeConnection("Data Source=" & Path.Combine(Cache, "HostCache.sdf")), cmd As SqlCeCommand = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = Sql
            cmd.ExecuteNonQuery()
        End Using
        Return New PaintedItemLookup(SqlConnectString(SqlPort), Cache)
    End Function

    <Fact>
    Public Sub CopyCreatesACacheTableThatTheCacheLacks()
        Dim Lookup As PaintedItemLookup = CacheChangedBy("DROP TABLE tblCALVENEXUser")
        Assert.True(Lookup.CopyHostTable())
        Lookup.CoreSqlConnectString = SqlConnectString(FreePort())
        ' FromHost starts True so the assert below proves the lookup itself cleared it after the
        ' recreated table answered.
        Dim User As CALVENEXUser = Nothing, FromHost As Boolean = True, Stamp As Date
        Assert.True(Lookup.LookupUser("1001", User, FromHost, Stamp))
        Assert.False(FromHost)
    End Sub

    <Fact>
    Public Sub CopyFailsWhenATableDoesNotCopy()
        ' The table still exists but with other columns, so copying into it fails and
        ' CopyHostTable returns False.
        Assert.False(CacheChangedBy("DROP TABLE MasterTableXRef; CREATE TABLE MasterTableXRef ( [Other] int )").CopyHostTable())
    End Sub

    <Fact>
    Public Sub TagHistoryComesByStoredProcedureAfterTheObservationsAreLogged()
        ' DBManager here reads its server from App.Configuration, pointed at this class's SQL port
        ' with SQL logins.
        App.Configuration.SQLDataSource = "127.0.0.1," & SqlPort
        App.Configuration.SQLIntegratedSecurity = False
        Dim Tag As EPCEncoding = New CALVENEX128(FilterValues.Component, ProcessCodes.NoMark, "DR1530MPL", 1, 1, 1, #1/2/2026#, 1, 77)
        ' Mono's WCF client leaves an ambient transaction on its thread, which SqlClient there would
        ' enlist in (and fail); so the observations are logged from a thread of their own.
        Dim Replies As New List(Of StationReply_v2)
        ' Replies is read only after Join, when the sender thread has finished adding to it.
        Dim Sender As New Threading.Thread(
            Sub()
                Dim Client As New CabineTRACKDataClient(New NetTcpBinding(SecurityMode.None), New EndpointAddress(String.Format("net.tcp://127.0.0.1:{0}/CabineTRACKData", WcfPort)))
                For Each Type As TagObservation.ObservationType In {TagObservation.ObservationType.PreFinishIn, TagObservation.ObservationType.Repair}
                    ' Both observations share tag, time and station and differ only in type, so
                    ' the history queries below can tell them apart.
                    Replies.Add(Client.LogTagObservation_v2(New TagObservation(#1/2/2026 3:04:05 AM#, Tag, "RECODE01", 1, 2, Type) With {.GroupId = "G", .Location = "L", .Comment = "CH"}))
                Next
                Client.Close()
            End Sub)
        Sender.Start()
        Sender.Join()
        Assert.Equal(2, Replies.Where(Function(r) Not r.IsError).Count())

        Dim History As List(Of TagObservation) = Nothing
        Dim Db As New DBManager(SqlConnectString(SqlPort))
        Assert.True(Db.GetTagHistoryByObservationType(Tag.UniqueId, TagObservation.ObservationType.PreFinishIn, History))
        ' Asking by type returns only the PreFinishIn observation, carrying the comment it was
        ' logged with.
        Assert.Equal("CH", Assert.Single(History).Comment)
        Assert.True(Db.GetTagHistory(Tag.UniqueId, History))
        Assert.Equal(New TagObservation.ObservationType() {TagObservation.ObservationType.PreFinishIn, TagObservation.ObservationType.Repair}, History.Select(Function(o) o.ObsType).ToArray())
        Assert.Equal("RECODE01", History(1).StationName)
        ' With no server on the port the call returns False and History ends up Nothing, not the
        ' previous list.
        Assert.False(New DBManager(SqlConnectString(FreePort())).GetTagHistory(Tag.UniqueId, History))
        Assert.Null(History)
    End Sub

    <Fact>
    Public Sub HostLinkLogsOnAndReportsASecondInitializeOfATagAsDuplicate()
        ' Serial 78 differs from the 77 logged in the history test, so only the two initializes
        ' below count for this tag.
        Dim Link As New CoreClientControl("127.0.0.1", WcfPort, SqlConnectString(SqlPort))
        Dim LogOn As New Concurrent.BlockingCollection(Of StationLogOnReply), Duplicates As New Concurrent.BlockingCollection(Of TagObservation)
        AddHandler Link.ConnectionStatusChanged, Sub(s, Connected, Reply) If Connected Then LogOn.Add(Reply)
        AddHandler Link.DuplicateTagProduced, Sub(Obs, Buffered) Duplicates.Add(Obs)
        Link.Start()
        Try
            Dim Reply As StationLogOnReply = Nothing, Duplicate As TagObservation = Nothing
            Assert.True(LogOn.TryTake(Reply, 20000))
            Assert.Equal("RECODE01", Reply.Name)
            Dim Tag As EPCEncoding = New CALVENEX128(FilterValues.Component, ProcessCodes.NoMark, "DR1530MPL", 1, 1, 1, #1/2/2026#, 1, 78)
            ' The same tag is initialized twice; the second is expected back through
            ' DuplicateTagProduced, within 20 s.
            For i As Integer = 1 To 2
                Link.LogTagObservation(New TagObservation(Date.Now, Tag, "RECODE01", 1, 1, TagObservation.ObservationType.Initialize) With {.GroupId = "G", .Location = "L"})
            Next
            Assert.True(Duplicates.TryTake(Duplicate, 20000))
            Assert.Equal(Tag.UniqueId, Duplicate.TagId.UniqueId)
        Finally
            Link.ShutdownWithWait(5000)
        End Try
    End Sub

    <Fact>
    Public Sub HostLinkLogsOnAgainAMinuteAfterTheCoreRejectedItsLogon()
        Dim Station As New Dictionary(Of String, Object) From {{"@ip", "10.0.0.9"}}
        ' Changing the station's stored address makes the logon from loopback rejected, seen as
        ' NotAuthorized.
        HostDb.Execute("UPDATE Station SET IPAddress = @ip", Station)
        Dim Link As New CoreClientControl("127.0.0.1", WcfPort)
        Dim LogOn As New Concurrent.BlockingCollection(Of StationLogOnReply), Reply As StationLogOnReply = Nothing
        AddHandler Link.ConnectionStatusChanged, Sub(s, Connected, r) If Connected Then LogOn.Add(r)
        Link.Start()
        Try
            Assert.True(Threading.SpinWait.SpinUntil(Function() Link.LastErrorCode = ErrorCode.NotAuthorized, 20000))
        Finally
            ' The address is restored in a Finally so the retried logon, and later tests, can
            ' succeed.
            Station("@ip") = "127.0.0.1"
            HostDb.Execute("UPDATE Station SET IPAddress = @ip", Station)
        End Try
        Try
            ' 90 s covers the minute before the retry plus time for the logon itself.
            Assert.True(LogOn.TryTake(Reply, 90000))
        Finally
            Link.ShutdownWithWait(5000)
        End Try
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub HostLinkWithoutADatabaseLooksUpOnceRestartedWithOne(ByVal ByEndpointName As Boolean)
        ' Created without a database connection string; only the Restart overload given below
        ' supplies one.
        Dim Link As New CoreClientControl("127.0.0.1", WcfPort)
        If ByEndpointName Then
            Link.Restart("netTCP_LocalHost", SqlConnectString(SqlPort))
        Else
            Link.Restart("127.0.0.1", WcfPort, SqlConnectString(SqlPort))
        End If
        Dim User As CALVENEXUser = Nothing, FromHost As Boolean, Stamp As Date
        Assert.True(Link.LookupUser("1001", User, FromHost, Stamp))
    End Sub
End Class
