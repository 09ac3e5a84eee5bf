Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports CabineTRACKHost
Imports Recoding_Station
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN
Imports System.Drawing
Imports Xunit

' The program's settings (App.Configuration), the host stand-in's database and FTDI_DEVICES are one per
' process, so test classes that set them must not run side by side.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Options, Exit, the host link and the shift change as the main window joins them, with the host
''' stand-in in this process and every modal box answered (its caption and text kept) by a timer.
''' </summary>
Public Class JobsOptionsHostTests
    ''' <summary>
    ''' Each port is taken once, when the class is first used, and the shared constructor binds the
    ''' SQL and WCF servers to them.
    ''' </summary>
    Private Shared ReadOnly SqlPort As Integer = FreePort(), WcfPort As Integer = FreePort()
    Private Shared Host As ServiceModel.ServiceHost

    ''' <summary>
    ''' Runs once, before the first fact. It opens a fresh host database seeded from Seed.sql, a TDS
    ''' server on loopback, the WCF service and a settings file of the class's own.
    ''' </summary>
    Shared Sub New()
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "jobs11-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        HostDb.Open(Path.Combine(Dir, "host.db"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Seed.sql"))
        ' Call lets a method run on a new object that is not kept in a variable.
        Call New TdsServer(IPAddress.Loopback, SqlPort).Start()
        Host = CabineTRACKService.Open("127.0.0.1", WcfPort)
        OwnSettings(Path.Combine(Dir, "StationConfig.xml")) ' Options and Exit save them
        With App.Configuration
            .HostIPAdrs = "127.0.0.1" : .HostPort = WcfPort : .SQLDataSource = "127.0.0.1," & SqlPort
            .SQLIntegratedSecurity = False : .SQLUser = "station" : .SQLPassword = "pw" : .StationName = "RECODE01"
            ' "pw1" hashed here is the password Answer types. An empty com port means no badge
            ' reader until Options sets one.
            .InstalledResourceCode = Security.EncryptStringMD5("pw1") : .BadgeReaderComPort = "" : .HelpScreenLink = ""
            .Shift1StartTime = TimeSpan.Parse("6:00") : .Shift2StartTime = TimeSpan.Parse("14:00") : .Shift3StartTime = TimeSpan.Parse("22:00")
        End With
        ' An empty device list means no FTDI device is present until a fact starts the scanner.
        Environment.SetEnvironmentVariable("FTDI_DEVICES", "")
    End Sub

    ''' <summary>Answers each modal box: the password box gets the password, frmOptions goes to OnOptions, any other box is answered No
    ''' (an OK box closes) but for keeping an untested SQL connection.</summary>
    Private Shared Function Answer(ByVal Seen As List(Of String), Optional ByVal OnOptions As Action(Of frmOptions) = Nothing) As Timer
        ' A WinForms timer ticks on the thread that runs its message loop: here the test thread,
        ' through Pump or a modal box's own loop.
        Dim t As New Timer With {.Interval = 150}
        AddHandler t.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    ' Only modal forms are answered, and each only once, because Tag is set below.
                    ' A frmOptions shown with Show is not modal, so the first fact drives it
                    ' itself.
                    If Not f.Modal OrElse f.Tag IsNot Nothing Then Continue For
                    f.Tag = "answered"
                    If TypeOf f Is frmEnterPassword Then
                        CType(f, frmEnterPassword).txtPassword.Text = "pw1" : CType(f, frmEnterPassword).btnOK.PerformClick()
                    ElseIf TypeOf f Is frmOptions Then
                        ' OnOptions is Nothing unless the fact passes it. Only facts that open
                        ' Options modally through the main window pass one.
                        OnOptions(CType(f, frmOptions))
                    Else
                        ' Takes the text from a private "msgbox_text" field when the box has one,
                        ' and otherwise from its first label.
                        Dim Field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        Seen.Add(If(Field IsNot Nothing, CStr(Field.GetValue(f)), f.Controls.OfType(Of Label)().First().Text))
                        ' Setting DialogResult on a modal form closes it. The answer is No for
                        ' every box, except Yes for the one about an untested SQL connection.
                        f.DialogResult = If(Seen.Last().Contains("you have not opened the connection"), DialogResult.Yes, DialogResult.No)
                    End If
                Next
            End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' Runs the test thread's message loop every 20 ms until Until holds or Ms milliseconds pass.
    ''' It does not assert; callers check afterwards.
    ''' </summary>
    Private Shared Sub Pump(ByVal Until As Func(Of Boolean), ByVal Ms As Integer)
        Dim Sw As Stopwatch = Stopwatch.StartNew()
        While Not Until() AndAlso Sw.ElapsedMilliseconds < Ms
            Application.DoEvents() : Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Reads an instance member by name, trying a property before a field and including non-public
    ''' ones. If neither exists, GetField returns Nothing and GetValue throws.
    ''' </summary>
    Private Shared Function Field(Of T)(ByVal Obj As Object, ByVal Name As String) As T
        Dim Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim P As PropertyInfo = Obj.GetType().GetProperty(Name, Flags)
        Return CType(If(P IsNot Nothing, P.GetValue(Obj), Obj.GetType().GetField(Name, Flags).GetValue(Obj)), T)
    End Function

    Private Shared Sub Invoke(ByVal Obj As Object, ByVal Name As String, ParamArray Args() As Object)
        ' Calls the first non-public instance method whose name and parameter count match.
        Obj.GetType().GetMethods(BindingFlags.NonPublic Or BindingFlags.Instance).First(Function(m) m.Name = Name AndAlso m.GetParameters().Length = Args.Length).Invoke(Obj, Args)
    End Sub

    ''' <summary>The badge scanner stand-in, listed as the USB badge receiver.</summary>
    Private Shared Function StartScanner() As Process
        Dim Port As Integer = FreePort()
        ' The device list now names the USB badge receiver with the scanner's port, so a badge
        ' reader is found from here on.
        Environment.SetEnvironmentVariable("FTDI_DEVICES", "0x1001,0x04036001,BS0001,USB badge receiver," & Port)
        StartScanner = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BadgeScanner.exe") & """ " & Port) With
                                     {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        ' Returns once the scanner has written its first line.
        StartScanner.StandardOutput.ReadLine()
    End Function

    <Fact>
    Public Sub OptionsOkRefusesShiftOrderHostIpAndAMissingBadgeReaderThenSaves()
        Dim Seen As New List(Of String), Scanner As Process = Nothing
        Dim t As Timer = Answer(Seen)
        ' frmOptions is shown with Show, not as a modal form. PerformClick runs OK synchronously,
        ' and the boxes it opens are answered by the timer during their own loops.
        Using f As New frmOptions(New M5eControl, False)
            f.Show()
            f.txtHelpLink.Text = "http://127.0.0.1/help"
            f.rdoUSBBasedBadge.Checked = True
            ' A second shift at 5:00 starts before the first at 6:00, the first refusal.
            f.dtpShift2StartTime.Value = Date.Today.AddHours(5)
            f.btnOK.PerformClick()
            f.dtpShift2StartTime.Value = Date.Today.AddHours(13)
            f.btnShifts.PerformClick()
            ' 300 cannot be an IPv4 octet, so the host address is refused.
            f.txtHostIPAdrs.Text = "127.0.0.300"
            f.btnOK.PerformClick()
            Assert.Same(f.tabGeneral, f.tbcOptions.SelectedTab) ' the refused field's page
            f.txtHostIPAdrs.Text = "127.0.0.1"
            f.btnOK.PerformClick()
            ' Waits up to 5 seconds for the three refusals: shift order, host address, then no USB
            ' badge reader.
            Pump(Function() Seen.Count = 3, 5000)
            ' DialogResult None means the form stayed open after each refused OK.
            Assert.Equal(DialogResult.None, f.DialogResult)
            Assert.StartsWith("Second Shift must begin after", Seen(0))
            Assert.StartsWith("The IP address of the host computer", Seen(1))
            Assert.StartsWith("No USB badge reader was detected", Seen(2))
            ' A refused OK saves nothing, so the second shift is still 14:00.
            Assert.Equal(TimeSpan.Parse("14:00"), App.Configuration.Shift2StartTime)

            Scanner = StartScanner()
            f.btnOK.PerformClick()
            ' With the scanner listed, OK passes and the form's result is OK.
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
        t.Stop() : Scanner.Kill()
        Environment.SetEnvironmentVariable("FTDI_DEVICES", "")
        ' Still three: the accepted OK opened no further box.
        Assert.Equal(3, Seen.Count)
        Assert.Equal(TimeSpan.Parse("13:00"), App.Configuration.Shift2StartTime)
        Assert.Equal("4097", App.Configuration.BadgeReaderComPort)
        Dim Saved As String = File.ReadAllText(DirectCast(App.Configuration.Provider, Westwind.Utilities.Configuration.ConfigurationFileConfigurationProvider(Of StationConfiguration)).ConfigurationFile)
        Assert.Contains("<add key=""Shift2StartTime"" value=""13:00:00"" />", Saved)
        ' Puts back the class's base settings and writes them to the file, so later facts start
        ' from them.
        App.Configuration.BadgeReaderComPort = "" : App.Configuration.BadgeReaderIsUSB = False
        App.Configuration.Shift2StartTime = TimeSpan.Parse("14:00") : App.Configuration.Write()
    End Sub

    <Fact>
    Public Sub MainWindowAppliesOptionsFollowsTheShiftAndRefusesExitWhileRunning()
        Dim Seen As New List(Of String)
        ' Options keeps hours and minutes only: late in a minute the third shift would start before the checks.
        If Date.Now.Second > 45 Then Threading.Thread.Sleep((61 - Date.Now.Second) * 1000)
        ' Read after the possible sleep, so the minute cannot roll over before the shifts are
        ' typed.
        Dim Now As TimeSpan = Date.Now.TimeOfDay
        ' Options: the shifts move so that the third starts a few seconds from now.
        Dim t As Timer = Answer(Seen, Sub(o)
                                          o.txtHelpLink.Text = "http://127.0.0.1/help"
                                          o.rdoUSBBasedBadge.Checked = True
                                          o.dtpShift1StartTime.Value = Date.Today.Add(Now).AddMinutes(-2)
                                          o.dtpShift2StartTime.Value = Date.Today.Add(Now).AddMinutes(-1)
                                          ' Options keeps hours and minutes. At 10:15:30 the
                                          ' shifts become 10:13, 10:14 and 10:16, so shift 2 is
                                          ' current and shift 3 starts 30 seconds later. The third
                                          ' shift is always at most about 60 seconds away.
                                          o.dtpShift3StartTime.Value = Date.Today.Add(Now).AddSeconds(61)
                                          ' Without BeginInvoke, OK would run inside this tick,
                                          ' and the boxes it opens would wait for a tick that
                                          ' cannot start.
                                          o.BeginInvoke(New Action(AddressOf o.btnOK.PerformClick)) ' after this tick, so the boxes OK opens are answered too
                                      End Sub)
        ' The scanner starts before frmMain, so the device list already names the receiver.
        Dim Main As New frmMain, Scanner As Process = StartScanner()
        Try
            Main.Show()
            Main.tbcModes.SelectedIndex = 6 ' the employee page, with no badge reader until Options
            Dim Link As CoreClientControl = Field(Of CoreClientControl)(Main, "m_coreClient")
            Pump(Function() Link.IsConnected, 40000)
            Assert.True(Link.IsConnected)
            Dim OldShifts As ShiftManager = Field(Of ShiftManager)(Main, "m_shiftManager")
            ' Invoked by reflection with no sender. Options opens modally and is filled by the
            ' handler above, and the call returns once it has closed.
            Invoke(Main, "mnuOptions_Click", Nothing, EventArgs.Empty)
            Dim Shifts As ShiftManager = Field(Of ShiftManager)(Main, "m_shiftManager")
            ' Options replaces the shift manager with a new one built from the typed shift times.
            Assert.NotSame(OldShifts, Shifts)
            Assert.Equal(2, Shifts.CurrentShiftNum)
            Dim Display As ToolStripStatusLabel = Field(Of ToolStripStatusLabel)(Main, "tsslCurrentShift")
            Assert.StartsWith("Shift 2: ", Display.Text)
            ' Shift change: the display follows, and the next serial tag starts the new shift at serial 1.
            Pump(Function() Display.Text.StartsWith("Shift 3: "), 70000)
            Assert.StartsWith("Shift 3: ", Display.Text)
            Dim Tag As IAWCTag = Field(Of TagManager)(Main, "m_tagManager").PeekNextTag
            ' The first tag of the new shift carries shift 3 and serial 1.
            Assert.Equal({3, 1}, {CInt(Tag.Shift), CInt(Tag.SerialNumber)})

            ' Exit while a run is active: refused with its message, the window stays.
            Dim RunMode As FieldInfo = GetType(frmMain).GetField("m_runMode", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' Sets the private run mode to the enum's value 2, the state in which Close is
            ' expected to be refused.
            RunMode.SetValue(Main, [Enum].ToObject(RunMode.FieldType, 2))
            Main.Close()
            Pump(Function() Seen.Count > 0, 3000)
            Assert.Equal("TAGS ARE STILL BEING READING!", Seen.Last())
            Assert.True(Main.Visible)
            ' Resets the run mode to 0, so the Close in Finally goes through.
            RunMode.SetValue(Main, [Enum].ToObject(RunMode.FieldType, 0))
        Finally
            t.Stop()
            Main.Close()
            Scanner.Kill() : Environment.SetEnvironmentVariable("FTDI_DEVICES", "")
            App.Configuration.BadgeReaderComPort = "" : App.Configuration.BadgeReaderIsUSB = False
            App.Configuration.Shift1StartTime = TimeSpan.Parse("6:00") : App.Configuration.Shift2StartTime = TimeSpan.Parse("14:00")
            App.Configuration.Shift3StartTime = TimeSpan.Parse("22:00") : App.Configuration.Write()
        End Try
        ' Checked after Finally, because its Close is the one that must succeed.
        Assert.False(Main.Visible)
    End Sub

    <Fact>
    Public Sub HostLinkStoresObservationsWhileAwayForwardsThemWhenBackAndLooksUpFromTheCache()
        ' The Options handler captures these two variables, so changing them later changes what
        ' the next Options call types.
        Dim Seen As New List(Of String), HostIp As String = "127.0.0.2", SqlSource As String = "127.0.0.1," & FreePort()
        Dim t As Timer = Answer(Seen, Sub(o)
                                          o.txtHelpLink.Text = "http://127.0.0.1/help"
                                          o.rdoUSBBasedBadge.Checked = True
                                          o.txtHostIPAdrs.Text = HostIp
                                          o.txtSnapShotSQLDataSource.Text = SqlSource
                                          o.BeginInvoke(New Action(AddressOf o.btnOK.PerformClick)) ' after this tick, so the boxes OK opens are answered too
                                      End Sub)
        Dim Main As New frmMain, Scanner As Process = StartScanner()
        ' A tag of item "DR1530MPL" with code NoMark and serial 99, used to test forwarding.
        Dim Tag As EPCEncoding = New CALVENEX128(FilterValues.Component, ProcessCodes.NoMark, "DR1530MPL", 1, 1, 1, #1/3/2026#, 1, 99)
        Try
            Main.Show()
            Dim Link As CoreClientControl = Field(Of CoreClientControl)(Main, "m_coreClient")
            Dim Lookup As PaintedItemLookup = Field(Of PaintedItemLookup)(Link, "m_PaintedItemLookup")
            Dim Status As ToolStripStatusLabel = Field(Of ToolStripStatusLabel)(Main, "tsslHostStatus")
            ' The private bulk-copy timestamp passes Date.MinValue once the painted-item cache has
            ' been filled, which the cache lookup below needs.
            Pump(Function() Status.BackColor = Color.LimeGreen AndAlso Field(Of Date)(Lookup, "_bulkCopyTimeStamp") > Date.MinValue, 60000)
            Assert.Equal(Color.LimeGreen, Status.BackColor)

            ' Options moves the host link to an address with no host and the SQL source to a dead port.
            Invoke(Main, "mnuOptions_Click", Nothing, EventArgs.Empty)
            Pump(Function() Status.BackColor = Color.Red, 20000) ' the link has left the host before the observation is sent
            ' A PreFinishIn observation is sent while the host light is red.
            Invoke(Main, "SendTagObservation", New TagObservation(Date.Now, Tag, "RECODE01", 1, 1, TagObservation.ObservationType.PreFinishIn) With {.GroupId = "G", .Location = "L"})
            ' The observation is held in the link's store: one entry, with the light still red.
            Pump(Function() Link.TagObservationCount = 1 AndAlso Status.BackColor = Color.Red, 20000)
            Assert.Equal(1, Link.TagObservationCount)
            Assert.Equal(Color.Red, Status.BackColor)
            ' Logs badge "1002" in while the host is away, and the user label is expected to show
            ' its holder's name.
            Invoke(Main, "HandleBadgeScan", "1002", False)
            Assert.Equal("Sam Ortiz", Field(Of Label)(Main, "lblUser").Text)
            Dim ProcessCode As Byte, FromHost As Boolean = True
            ' FromHost starts as True, so the assertion sees the lookup set it False: an answer
            ' from the cache.
            Assert.True(Link.LookupProcessCodeFromItemBase("DR1530MPL", ProcessCode, FromHost) AndAlso Not FromHost)

            ' Back on the host: the stored observation is forwarded and lands in the host database.
            HostIp = "127.0.0.1" : SqlSource = App.Configuration.SQLDataSource.Split(","c)(0) & "," & SqlPort
            Invoke(Main, "mnuOptions_Click", Nothing, EventArgs.Empty)
            ' The count reaches 0 once the stored observation has been forwarded, within 30
            ' seconds.
            Pump(Function() Link.TagObservationCount = 0 AndAlso Status.BackColor = Color.LimeGreen, 30000)
            Assert.Equal(0, Link.TagObservationCount)
            Assert.Equal(Color.LimeGreen, Status.BackColor)
            Dim History As List(Of TagObservation) = Nothing
            ' Reads the host database directly through DBManager, with the connection string for
            ' the snapshot catalog.
            Assert.True(New DBManager(Globals.GetSQLConnectionString(App.Configuration.SQLSnapshotInitialCatalog)).GetTagHistory(Tag.UniqueId, History))
            Assert.Equal("RECODE01", Assert.Single(History).StationName)
            Assert.Equal(TagObservation.ObservationType.PreFinishIn, History(0).ObsType) ' "Pre-FIN In": longer than 6 characters
        Finally
            t.Stop()
            Main.Close()
            Scanner.Kill() : Environment.SetEnvironmentVariable("FTDI_DEVICES", "")
            App.Configuration.BadgeReaderComPort = "" : App.Configuration.BadgeReaderIsUSB = False
        End Try
    End Sub
End Class
