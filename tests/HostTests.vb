Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports CabineTRACKHost
Imports RenleTro.CabineTRACK.CALVENEX
Imports Xunit

''' <summary>
''' The station's own host code (PaintedItemLookup, DBManager) against the plant host stand-in,
''' started once for these tests on free ports over a new database.
''' </summary>
Public Class HostTests
    Private Shared ReadOnly SqlPort As Integer = FreePort()
    Private Shared ReadOnly WcfPort As Integer = FreePort()
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "hosttests-" & Guid.NewGuid().ToString("N"))

    Shared Sub New()
        Directory.CreateDirectory(Dir)
        HostDb.Open(Path.Combine(Dir, "host.db"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Seed.sql"))
        Call New TdsServer(IPAddress.Loopback, SqlPort).Start()
        CabineTRACKService.Open("127.0.0.1", WcfPort)
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Shared Function SqlConnectString(ByVal Port As Integer) As String
        Return String.Format("Data Source=127.0.0.1,{0};Initial Catalog=CALVENEXSnapshot;User ID=station;Password=pw", Port)
    End Function

    <Fact>
    Public Sub LookupsAskTheHostFirstAndTheCopiedCacheWhenItIsDown()
        Dim Lookup As New PaintedItemLookup(SqlConnectString(SqlPort), Path.Combine(Dir, "cache"))
        Dim User As CALVENEXUser = Nothing, FromHost As Boolean, Stamp As Date
        Assert.True(Lookup.LookupUser("1001", User, FromHost, Stamp))
        Assert.True(FromHost)
        Assert.Equal("Pat Miller", User.EmployeeName)
        Assert.False(Lookup.LookupUser("9999", User, FromHost, Stamp))
        Assert.Equal(Date.MinValue, Stamp)

        Dim Item As RFIDItemBaseRecord = Nothing, Code As Byte
        Assert.True(Lookup.LookupRFIDItemBasePlusProcCode("DR1530MPLC", Item, Code, FromHost, Stamp))
        Assert.Equal(3, Code)
        Assert.Equal(0.75D, Item.Thickness)
        Dim Colors As List(Of MasterItemRecord) = Nothing
        Assert.True(Lookup.GetColorsFromMasterTable(Colors, FromHost, Stamp))
        Assert.Equal({"CH=Cherry", "ES=Espresso", "NT=Natural"}, Colors.Select(Function(c) c.DisplayString()))

        Assert.True(Lookup.CopyHostTable())
        Lookup.CoreSqlConnectString = SqlConnectString(FreePort())
        Assert.True(Lookup.LookupRFIDItemBase("DF0630OAK", Item, FromHost, Stamp))
        Assert.False(FromHost)
        Assert.Equal("Drawer front 6x30 oak", Item.Description)
    End Sub
End Class
