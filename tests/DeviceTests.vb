Imports System.Collections.Concurrent
Imports System.Threading
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN
Imports RenleTro.RFID.ThingMagic
Imports Recoding_Station
Imports Xunit

''' <summary>The program's device controllers on the stand-ins: the simulated reader, the FTDI link and the badge scanner.</summary>
Public Class DeviceTests

    <Fact>
    Public Sub M5eControlConnectsToTheSimulatedReaderAndReportsTheTagsInTheField()
        CALVENEX128Factory.Register()
        Dim Tag As New CALVENEX128(FilterValues.AllOthers, ProcessCodes.NoMark, "HOL-7000", 1, 1, 1, Today, 1, 42)
        ' GetTempFileName leaves an empty file behind, so the first read below sees an empty
        ' field. Writing a line into this file is how the test puts a tag in front of the reader.
        Dim Field As String = IO.Path.GetTempFileName()
        ' The field file is chosen through a process-wide environment variable set before the
        ' controller is created and started. ConnectedReader and the fixture set the same
        ' variable.
        Environment.SetEnvironmentVariable("RFID_FIELD_FILE", Field)
        Dim Reader As New M5eControl With {.SerialNumber = "RG0001", .Antenna = Antennas.Port1}
        ' Faulted is written from the controller's event handlers. The BlockingCollection lets the
        ' test thread wait, with a timeout, for each batch of tags the reader reports.
        Dim Connected As New ManualResetEventSlim(), Faulted As Boolean, Reads As New BlockingCollection(Of List(Of C1G2.RFIDTag))
        AddHandler Reader.ConnectionStatusChanged, Sub(IsConnected) If IsConnected Then Connected.Set()
        ' Or keeps Faulted set once any Faulted state has been seen, until the test clears it on
        ' purpose.
        AddHandler Reader.StatusChange, Sub(s, State) Faulted = Faulted Or State = M5eControl.CtrlState.Faulted
        AddHandler Reader.RFIDTagsRead, Sub(s, Tags) Reads.Add(Tags)
        Try
            Reader.Start()
            ' TxPower is clamped through the reader's driver, which exists once the controller first tries to connect.
            Assert.True(SpinWait.SpinUntil(Function()
                                               ' SpinUntil keeps calling this for up to 5000 ms;
                                               ' returning False on the NullReferenceException
                                               ' makes it poll again. Any other exception from the
                                               ' setter ends the test.
                                               Try
                                                   Reader.TxPower = 21
                                                   Return True
                                               Catch ex As NullReferenceException
                                                   Return False
                                               End Try
                                           End Function, 5000))
            Assert.True(Connected.Wait(5000))
            ' States reported while connecting are forgotten here, so the final assert only counts
            ' a fault raised during the reads.
            Faulted = False
            ' With -1 the read keeps reporting batches until StopReadTagWithWait, which the
            ' repeated takes below rely on.
            Reader.StartReadTag(-1)
            Dim Tags As List(Of C1G2.RFIDTag) = Nothing
            Assert.True(Reads.TryTake(Tags, 5000))
            Assert.Empty(Tags) ' an empty field is no fault
            ' The file is rewritten with one line: a 24-digit hex field, a space, then "4000" and
            ' the tag's full hex. The reader must report that tag back as EPCData equal to Tag.
            IO.File.WriteAllText(Field, "E28011002000100012340001 " & "4000" & Tag.GetHexStringFull() & vbLf)
            ' Empty batches read before the file changed may still be queued. Each TryTake waits
            ' up to 1000 ms, and polling goes on until a batch holds a tag or 5000 ms pass.
            Assert.True(SpinWait.SpinUntil(Function() Reads.TryTake(Tags, 1000) AndAlso Tags.Count > 0, 5000))
            Assert.Equal(Tag, Tags(0).EPCData)
            Assert.True(Reader.StopReadTagWithWait())
            Assert.False(Faulted)
        Finally
            ' Runs even after a failed assert, so the controller is stopped before its field file
            ' is deleted.
            Reader.ShutdownWithWait(3000)
            IO.File.Delete(Field)
        End Try
    End Sub

    ''' <summary>A controller connected to the simulated reader on the given field file, at 21 dBm.</summary>
    Private Shared Function ConnectedReader(ByVal Field As String) As M5eControl
        ' Unlike the first test, TxPower is set only after the connected event, when the setter no
        ' longer throws. The caller owns the returned controller and must shut it down.
        Environment.SetEnvironmentVariable("RFID_FIELD_FILE", Field)
        Dim Reader As New M5eControl With {.SerialNumber = "RG0001", .Antenna = Antennas.Port1}
        Dim Connected As New ManualResetEventSlim()
        AddHandler Reader.ConnectionStatusChanged, Sub(IsConnected) If IsConnected Then Connected.Set()
        Reader.Start()
        Assert.True(Connected.Wait(5000))
        Reader.TxPower = 21
        Return Reader
    End Function

    <Fact>
    Public Sub M5eControlRecodesWithNoLimitKillsOnlyTheTagAskedForAndFinishesUntilStopped()
        CALVENEX128Factory.Register()
        ' A settings file under a new GUID name, so this test's configuration is its own.
        OwnSettings(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml"))
        ' All fields but process code, item and serial are fixed, so equal arguments give an equal
        ' hex string. For example, Hex(NoMark, "HOL-7001", 1) is what the file must hold once
        ' serial 1 is recoded.
        Dim Hex As Func(Of ProcessCodes, String, Integer, String) = Function(Code, Item, Serial) New CALVENEX128(FilterValues.AllOthers, Code, Item, 1, 1, 1, Today, 1, CUShort(Serial)).GetHexStringFull()
        ' The serial fills the last four hex digits of the first field, e.g. 2 gives "…12340002",
        ' so each tag line starts differently.
        Dim Line As Func(Of String, Integer, String) = Function(Item, Serial) String.Format("E2801100200010001234{0:X4} 4000{1}", Serial, Hex(ProcessCodes.NoMark, Item, Serial))
        Dim Field As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(Field, {Line("HOL-7000", 1), Line("HOL-7000", 2)})
        Dim Reader As M5eControl = ConnectedReader(Field)
        Dim Reads As New BlockingCollection(Of List(Of C1G2.RFIDTag)), Kills As New BlockingCollection(Of String), TimedOut As Boolean
        AddHandler Reader.RFIDTagsRead, Sub(s, Tags) Reads.Add(Tags)
        AddHandler Reader.KillTagResponse, Sub(s, Killed, Status, Msg) Kills.Add(Status & " " & Msg)
        AddHandler Reader.RFIDProcessTimeout, Sub(s) TimedOut = True
        App.Configuration.MultiTagScanning = True ' as multi-tag killing sets it
        Try
            ' A recode of 0 tags has no limit: both tags of the item are recoded.
            Reader.StartRecodeTag("HOL-7000", "HOL-7001", ProcessCodes.NoMark, 0)
            ' The reader writes recoded tags back into the field file, so the test polls the file
            ' for up to 10000 ms. Both serials must appear under the new item with process code
            ' and serial unchanged.
            Assert.True(SpinWait.SpinUntil(Function() IO.File.ReadAllText(Field).Contains(Hex(ProcessCodes.NoMark, "HOL-7001", 1)) AndAlso
                                                      IO.File.ReadAllText(Field).Contains(Hex(ProcessCodes.NoMark, "HOL-7001", 2)), 10000))
            Assert.True(Reader.StopWriteTagWithWait())

            ' A kill of a tag that is no longer in the field, while another is, fails with its reason.
            Reader.StartReadTag(-1)
            Dim Tags As List(Of C1G2.RFIDTag) = Nothing
            ' Both recoded tags must be read before the field is cut down, so the kill below has a
            ' real tag object for serial 1.
            Assert.True(SpinWait.SpinUntil(Function() Reads.TryTake(Tags, 1000) AndAlso Tags.Count = 2, 5000))
            Assert.True(Reader.StopReadTagWithWait())
            ' Only serial 2 stays in the field, so the kill of serial 1 gets a tag, but not the
            ' one asked for.
            IO.File.WriteAllLines(Field, {Line("HOL-7001", 2)})
            Reader.StartKillTag(1000, Tags.First(Function(t) t.FullEPCHexString.Contains(Hex(ProcessCodes.NoMark, "HOL-7001", 1))))
            Dim Kill As String = Nothing
            Assert.True(Kills.TryTake(Kill, 5000))
            ' The handler joins Status and Msg with a space, so a failed kill with that reason
            ' gives exactly this string.
            Assert.Equal("False Tag doesn't match", Kill)

            ' A finish runs until stopped, not until the kill's timeout.
            Reader.StartFinishRecodeTag(New List(Of PaintedItemRecord) From {New PaintedItemRecord With {.ComponentItemBase = "HOL-7001", .ParentItemBase = "HOL-7001C"}}, 0, False, False, False)
            ' Two seconds is twice the kill's 1000 ms timeout, so a finish bound to that timeout
            ' would already have raised RFIDProcessTimeout.
            Thread.Sleep(2000)
            IO.File.AppendAllText(Field, Line("HOL-7001", 3) & vbLf)
            ' The finished tag must carry the parent item from the record and the Double process
            ' code, with serial 3 kept.
            Assert.True(SpinWait.SpinUntil(Function() IO.File.ReadAllText(Field).Contains(Hex(ProcessCodes.Double, "HOL-7001C", 3)), 5000))
            Assert.False(TimedOut)
            Assert.True(Reader.StopWriteTagWithWait())
        Finally
            ' App.Configuration is shared by every test, so the flag is put back even if an assert
            ' failed.
            App.Configuration.MultiTagScanning = False
            Reader.ShutdownWithWait(3000)
            IO.File.Delete(Field)
        End Try
    End Sub

    <Fact>
    Public Sub BadgeControlReceivesABadgeFromTheScannerAndGoesInactiveAfterTheTimeoutNotBefore()
        ' Binding port 0 lets the system pick a free port. The listener is stopped at once so the
        ' scanner process can bind that port.
        Dim Free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Free.Start()
        Dim Port As Integer = CType(Free.LocalEndpoint, Net.IPEndPoint).Port
        Free.Stop()
        ' The first field, 0x1001, is the location id passed to BadgeControl and asserted below.
        ' The last field is the scanner's port.
        Environment.SetEnvironmentVariable("FTDI_DEVICES", "0x1001,0x04036001,BS0001,USB badge receiver," & Port)
        Dim Scanner As Process = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BadgeScanner.exe") & """ " & Port) With
                                               {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        Dim Badge As New BadgeControl(&H1001UI, TimeSpan.FromSeconds(30))
        Dim Scans As New BlockingCollection(Of String), Inactive As New ManualResetEventSlim()
        AddHandler Badge.RxBarcode, Sub(s, Data) Scans.Add(Data)
        AddHandler Badge.Inactivity, Sub(s) Inactive.Set()
        Try
            ' Blocks until the scanner prints its first line, so the controller does not try to
            ' connect before it listens.
            Scanner.StandardOutput.ReadLine() ' listening
            Dim LocationId As UInteger
            Assert.True(BarcodeControl.DetectUSBReader(LocationId))
            Assert.Equal(&H1001UI, LocationId)
            ' An instance built from a COM port name reports UInteger.MaxValue as its LocationId.
            Assert.Equal(UInteger.MaxValue, New BadgeControl("COM9", TimeSpan.FromSeconds(30)).LocationId) ' a COM port instance has none
            Badge.Start()
            Assert.True(SpinWait.SpinUntil(Function() Badge.IsConnected, 10000))
            Scanner.StandardInput.WriteLine("12345")
            Dim Scan As String = Nothing
            Assert.True(Scans.TryTake(Scan, 5000))
            Assert.Equal("12345", Scan)
            ' With a 30 s timeout counted from the scan, nothing may fire in the first 28 s. The
            ' event must then fire within the next 5 s, leaving 2 to 3 s of slack on each side.
            Assert.False(Inactive.Wait(28000))
            Assert.True(Inactive.Wait(5000))
        Finally
            Badge.ShutdownWithWait(3000)
            Scanner.Kill()
        End Try
    End Sub
End Class
