Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN
Imports Xunit

Public Class LibraryTests

    ''' <summary>The host stand-in (stubs/CabineTRACKHost) run as its own process on free ports.</summary>
    Private Class HostStandIn
        Implements IDisposable
        ''' <summary>
        ''' Both ports are chosen when the object is built, before the process starts, so a client
        ''' can be pointed at WcfPort while nothing listens there yet.
        ''' </summary>
        Public ReadOnly WcfPort As Integer = FreePort(), SqlPort As Integer = FreePort()
        ''' <summary>
        ''' Each instance puts its database in a new temp folder, so runs never share rows.
        ''' </summary>
        Public ReadOnly Db As String = Path.Combine(NewDir(), "host.db")
        Private Proc As Process

        Public ReadOnly Property SqlConnectionString As String
            Get
                ' Count connects with this string to the host's SQL port on loopback.
                Return String.Format("Data Source=127.0.0.1,{0};Initial Catalog=CALVENEXSnapshot;User ID=station;Password=station", SqlPort)
            End Get
        End Property

        Public Sub Start()
            Dim Exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CabineTRACKHost.exe")
            ' The paths are quoted so that spaces in the base directory or the temp folder survive
            ' as single arguments.
            Proc = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" --wcf-port {1} --sql-port {2} --db ""{3}""", Exe, WcfPort, SqlPort, Db)) With {
                                 .UseShellExecute = False, .RedirectStandardOutput = True})
            ' Reading the redirected output asynchronously keeps the child process from stalling
            ' on a full output pipe.
            Proc.BeginOutputReadLine()
            ' The SQL port is checked first, then the WCF port. Each gets up to 300 tries 100 ms
            ' apart, which is about 30 seconds per port.
            For Each Port As Integer In {SqlPort, WcfPort}
                Dim Up As Boolean = False
                For i As Integer = 1 To 300
                    Try
                        ' Opening and at once closing a connection is the readiness test, and a
                        ' refused connection throws SocketException.
                        Using c As New TcpClient("127.0.0.1", Port)
                        End Using
                        Up = True
                        Exit For
                    Catch ex As SocketException
                        ' If the process has already ended, failing here gives a clear message
                        ' instead of waiting out the remaining tries.
                        Assert.False(Proc.HasExited, "the host stand-in ended")
                        Thread.Sleep(100)
                    End Try
                Next
                Assert.True(Up, "the host stand-in does not listen on " & Port)
            Next
        End Sub

        Public Sub [Stop]()
            ' Returns at once when Start never ran or the process is gone, so Dispose after a
            ' failed Start, or a second Stop, does nothing.
            If Proc Is Nothing OrElse Proc.HasExited Then Return
            Proc.Kill()
            ' Waiting for the exit means the process is gone before the test moves on.
            Proc.WaitForExit()
        End Sub

        Public Function Count(ByVal Sql As String, ByVal Value As String) As Integer
            Using cn As New SqlConnection(SqlConnectionString), cmd As New SqlCommand(Sql, cn)
                cmd.Parameters.AddWithValue("@v", Value)
                cn.Open()
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub
    End Class

    Private Shared Function NewDir() As String
        ' The GUID in "N" format (32 hex digits, no dashes) makes each folder name unique.
        Dim d As String = Path.Combine(Path.GetTempPath(), "librarytests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    Private Shared Function Obs(ByVal Station As String, ByVal Type As TagObservation.ObservationType) As TagObservation
        ' The timestamp, group and comment are fixed, so the tests vary only the station and the
        ' type.
        Return New TagObservation(#1/2/2026 3:04:05 AM#, "", Station, 1, 2, Type) With {.GroupId = "G1", .Comment = "c"}
    End Function

    <Fact>
    Public Sub StoreGivesObservationsOldestFirstUntilDeleted()
        ' A new folder makes the store start empty.
        Dim Store As New TagObservationStore(NewDir())
        Store.Open()
        CALVENEX128Factory.Register()
        Dim Tag As New CALVENEX128(FilterValues.Component, ProcessCodes.NoMark, "DR1530MPL", 1, 1, 1, #1/2/2026#, 1, 7)
        Dim First As TagObservation = Obs("RC1", TagObservation.ObservationType.Repair)
        ' Only the first observation carries a tag and a sub-code, so the test checks that both
        ' survive storage while the second one comes back with an empty SubCodes list.
        First.TagId = Tag
        First.SubCodes = New List(Of TagObservation.CALVENEXCodeFlag) From {New TagObservation.CALVENEXCodeFlag("DMG", "R1", True)}
        Store.Append(First)
        Store.Append(Obs("RC2", TagObservation.ObservationType.Kill))
        Assert.Equal(2, Store.TagObservationCount)
        ' WaitOne(0) polls the handle without blocking. The test expects it to be set while rows
        ' remain and reset once the store is empty.
        Assert.True(Store.TagsAvailable.WaitOne(0))

        Dim Id As Integer, Got As TagObservation = Nothing
        ' GetOldest hands back the oldest row through ByRef Id and Got without removing it. Only
        ' DeleteTagObservation(Id) moves on to the next row, so rows come back in Append order.
        Assert.True(Store.GetOldest(Id, Got))
        Assert.Equal("RC1", Got.StationName)
        Assert.Equal(TagObservation.ObservationType.Repair, Got.ObsType)
        Assert.Equal(First.Timestamp, Got.Timestamp)
        ' The tag assigned to TagId is expected back as EPCData holding the tag's full hex string.
        Assert.Equal(Tag.GetHexStringFull(), Got.EPCData)
        Assert.Equal("R1", Got.SubCodes.Single().Code2)
        Store.DeleteTagObservation(Id)

        Assert.True(Store.GetOldest(Id, Got))
        Assert.Equal("RC2", Got.StationName)
        Assert.Empty(Got.SubCodes)
        Store.DeleteTagObservation(Id)
        Assert.True(Store.IsEmpty)
        Assert.False(Store.TagsAvailable.WaitOne(0))
        ' On an empty store GetOldest returns False.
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
        ' Reopening the same folder keeps the row that was appended before Close.
        Store.Open()
        Assert.Equal(1, Store.TagObservationCount)
        Store.Close()

        ' Writing 1.1 into the version file makes the next Open move the old database aside to
        ' TagObservationStoreCALVENEX-1.1.sdf.bak, start empty, and write 1.3 as the first line.
        File.WriteAllText(Path.Combine(Dir, "DBVersion.txt"), "1.1")
        Store = New TagObservationStore(Dir)
        Store.Open()
        Assert.True(Store.IsEmpty)
        Assert.True(File.Exists(Path.Combine(Dir, "TagObservationStoreCALVENEX-1.1.sdf.bak")))
        Assert.Equal("1.3", File.ReadAllLines(Path.Combine(Dir, "DBVersion.txt"))(0))
        Store.Close()
    End Sub

    <Fact>
    Public Sub TagObservationComesBackFromXmlAsAHostMessage()
        Dim Sent As TagObservation = Obs("RC1", TagObservation.ObservationType.Initialize)
        ' A non-hex EPCData is expected to come back unchanged as text.
        Sent.EPCData = "not a tag"
        Sent.SubCodes = New List(Of TagObservation.CALVENEXCodeFlag) From {New TagObservation.CALVENEXCodeFlag("A", "B", True)}
        ' The XML is read through the base HostMessage deserializer, and TryCast gives Nothing
        ' unless that deserializer maps it back to a TagObservation.
        Dim Back As TagObservation = TryCast(HostMessage.XmlDeserialize(Sent.XmlSerialize()), TagObservation)
        Assert.NotNull(Back)
        Assert.Equal(Sent.ToString(), Back.ToString())
        Assert.Equal(TagObservation.ObservationType.Initialize, Back.ObsType)
        Assert.Equal("B", Back.SubCodes.Single().Code2)
        ' For XML that is no known message, TryXmlDeserialize returns Nothing instead of throwing.
        Assert.Null(HostMessage.TryXmlDeserialize("<Other />"))
    End Sub

    <Fact>
    Public Sub CoreClientStoresObservationsWhileTheHostIsAwayAndForwardsThem()
        Using Host As New HostStandIn()
            ' The client starts before the host does, so the observation has to go to the local
            ' store first.
            Dim Client As New CoreClientControl("127.0.0.1", Host.WcfPort, Nothing)
            Dim Stored As New ManualResetEvent(False), AllSent As New ManualResetEvent(False)
            AddHandler Client.TagObservationStored, Sub(s, n) Stored.Set()
            ' AllSent is set only when TagObservationSent reports n = 0, which the test reads as
            ' nothing left to forward.
            AddHandler Client.TagObservationSent, Sub(s, n) If n = 0 Then AllSent.Set()
            Client.Start()
            ' A fresh GUID in the comment lets Count find exactly this row among the host's rows.
            Dim Marker As String = Guid.NewGuid().ToString("N")
            Dim Sent As TagObservation = Obs("RC1", TagObservation.ObservationType.Repair)
            Sent.Comment = Marker
            Assert.True(Client.LogTagObservation(Sent))
            Assert.True(Stored.WaitOne(30000), "not stored while the host is away")
            Host.Start()
            ' Host.Start itself waits up to about 30 seconds per port, and forwarding then has up
            ' to 60 seconds.
            Assert.True(AllSent.WaitOne(60000), "not forwarded once the host is back")
            Client.ShutdownWithWait(5000)
            ' Exactly one row is expected, so the observation was forwarded once and not
            ' duplicated.
            Assert.Equal(1, Host.Count("SELECT COUNT(*) FROM TagObservation WHERE Comment = @v AND ObservationType = 'Repair'", Marker))
        End Using
    End Sub

    ''' <summary>
    ''' NoResponse is expected to be an error but not a transmission error, and ServerTimeoutError
    ''' to be both.
    ''' </summary>
    <Theory>
    <InlineData(ErrorCode.Success, False, False)>
    <InlineData(ErrorCode.NoResponse, True, False)>
    <InlineData(ErrorCode.ServerTimeoutError, True, True)>
    Public Sub RepliesTellErrorsAndTransmissionErrors(ByVal Code As ErrorCode, ByVal IsError As Boolean, ByVal IsTxError As Boolean)
        Dim Reply As New StationReply_v2(Code, "m")
        Assert.Equal(IsError, Reply.IsError)
        Assert.Equal(IsTxError, Reply.IsTxError)
        ' Wrapping the reply in StationReply is expected to keep its IsError value.
        Assert.Equal(IsError, New StationReply(Reply).IsError)
        Reply.ClearError()
        Assert.False(Reply.IsError)
    End Sub

    <Fact>
    Public Sub PalletItemIsAZeroOrderOnlyForOrderNumberZero()
        ' "000" counts as a zero order, while an 11-digit order number does not.
        Assert.True((New GlazePalletItemRecord With {.OrderNo = "000"}).IsZeroOrder())
        Assert.False((New GlazePalletItemRecord With {.OrderNo = "12345678901"}).IsZeroOrder())
    End Sub

End Class
