Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports RenleTro.CabineTRACK.CALVENEX
Imports Recoding_Station
Imports Xunit

''' <summary>
''' The main form as the program opens it, with the host stand-in, the badge scanner stand-in (each
''' in its own process, on free ports) and the simulated reader; the form and stand-ins are shared
''' by the tests of the class.
''' </summary>
Public Class BadgeReadStationFixture
    Implements IDisposable

    ''' <summary>
    ''' A new folder per fixture holds the host database, the field file and the cache.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "jobs-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Field As String = Path.Combine(Dir, "field.txt")
    Public ReadOnly SqlPort As Integer = FreePort()
    Public ReadOnly Host, Scanner As Process
    Public ReadOnly Main As frmMain
    ''' <summary>
    ''' The form writes this shared settings file as it closes. Its contents are saved here and put
    ''' back in Dispose.
    ''' </summary>
    Private ReadOnly Settings As String = Path.Combine(Globals.GetCommonAppDataPath(), "StationConfig.xml")
    Private ReadOnly Saved As String

    Private Shared Function Start(ByVal Exe As String, ByVal Args As String) As Process
        Start = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Exe) & """ " & Args) With
                              {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardInput = True})
        ' Blocks until the started process prints its first line, so nothing connects to it before
        ' it listens.
        Start.StandardOutput.ReadLine() ' listening
    End Function

    Public Sub New()
        Directory.CreateDirectory(Dir)
        Saved = If(File.Exists(Settings), File.ReadAllText(Settings), Nothing) ' the form saves its settings as it closes
        ' Each port is asked for separately.
        Dim WcfPort As Integer = FreePort(), BadgePort As Integer = FreePort()
        Host = Start("CabineTRACKHost.exe", String.Format("--wcf-port {0} --sql-port {1} --db ""{2}""", WcfPort, SqlPort, Path.Combine(Dir, "host.db")))
        Scanner = Start("BadgeScanner.exe", BadgePort.ToString())
        File.WriteAllText(Field, "")
        Environment.SetEnvironmentVariable("RFID_FIELD_FILE", Field)
        ' Two device entries separated by ";": the badge receiver with its port, and the reader
        ' whose serial matches RG900_SerialNumber below.
        Environment.SetEnvironmentVariable("FTDI_DEVICES", "0x1001,0x04036001,BS0001,USB badge receiver," & BadgePort & ";0x1002,0x0403A629,RG0001,RFID reader")
        With App.Configuration
            .HostIPAdrs = "127.0.0.1" : .HostPort = WcfPort : .SQLDataSource = "127.0.0.1," & SqlPort
            ' 4097 is &H1001 in decimal (4096 + 1), the badge receiver's location id from
            ' FTDI_DEVICES.
            .RG900_SerialNumber = "RG0001" : .BadgeReaderComPort = "4097" : .BadgeReaderIsUSB = True
        End With
        Main = New frmMain()
        Main.Show()
        ' The form is only usable once both status labels turn LimeGreen; up to 60 s is allowed
        ' for host and reader to connect.
        WaitFor(Function() Main.tsslRG900Status.BackColor = Color.LimeGreen AndAlso Main.tsslHostStatus.BackColor = Color.LimeGreen, 60)
    End Sub

    ''' <summary>Runs the form's messages until the condition holds (or the seconds pass); returns the condition.</summary>
    Public Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Double = 10) As Boolean
        ' The form lives on this thread, so messages are pumped while polling every 20 ms. The
        ' condition is checked once more at the end, so one that turns true right at the deadline
        ' still counts.
        Dim Until As Date = Now.AddSeconds(Seconds)
        While Not Condition() AndAlso Now < Until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return Condition()
    End Function

    ''' <summary>A badge scanned on the scanner (again while the scanner is still connecting); True once the form shows that user.</summary>
    Public Function Scan(ByVal Badge As String, ByVal Name As String) As Boolean
        ' Up to ten scans, each followed by a 2 s wait, about 20 s in all. A badge written while
        ' the scanner is still connecting may not reach the form.
        For i As Integer = 1 To 10
            Scanner.StandardInput.WriteLine(Badge)
            If WaitFor(Function() Main.lblUser.Text = Name AndAlso Not Main.pnlLogIn.Visible, 2) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Acts on the next dialog the form opens (while a modal call runs), once.</summary>
    Public Sub OnDialog(ByVal Act As Action(Of Form))
        ' Ticks run on the UI thread even inside a modal dialog's loop. The timer stops before
        ' acting, so Act runs once, on the first visible form other than Main.
        Dim t As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f IsNot Main AndAlso f.Visible Then t.Stop() : Act(f) : Exit For
                               Next
                           End Sub
        t.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is closed before the host and scanner are killed, and the saved settings are
        ' written back or the file removed.
        Main.Close()
        Main.Dispose()
        Host.Kill()
        Scanner.Kill()
        If Saved Is Nothing Then File.Delete(Settings) Else File.WriteAllText(Settings, Saved)
    End Sub
End Class

Public Class JobsBadgeReadTests
    Implements IClassFixture(Of BadgeReadStationFixture)

    ''' <summary>
    ''' One fixture is shared by every test in the class, so a test cannot assume who is logged in.
    ''' Each starts by scanning a badge or logging out.
    ''' </summary>
    Private ReadOnly S As BadgeReadStationFixture
    Private ReadOnly Main As frmMain

    Public Sub New(ByVal Fixture As BadgeReadStationFixture)
        S = Fixture
        Main = Fixture.Main
    End Sub

    <Fact>
    Public Sub BadgeLogsInAndLogOutLogsOut()
        Assert.True(S.Scan("1002", "Sam Ortiz"))
        Main.btnLogOut.PerformClick()
        Assert.True(Main.pnlLogIn.Visible)
        Assert.Equal("", Main.lblUser.Text)
        Assert.True(S.Scan("1001", "Pat Miller"))
    End Sub

    <Fact>
    Public Sub MenuLogInTakesABadgeNumberAsPasswordAndRefusesAnUnknownOne()
        ' Logs out first, since an earlier test may have left a user logged in.
        Main.btnLogOut.PerformClick()
        Dim Refused As String = Nothing
        For Each Badge In {"9999", "1002"}
            ' The dialog handler must be set before the menu click, because the click blocks until
            ' the dialog closes.
            S.OnDialog(Sub(f)
                           Dim p As frmEnterPassword = DirectCast(f, frmEnterPassword)
                           p.txtPassword.Text = Badge
                           ' For the unknown badge, a second handler is queued to catch and close
                           ' the message shown after OK is pressed.
                           If Badge = "9999" Then S.OnDialog(Sub(m)
                                                                 Refused = m.Text
                                                                 m.Close()
                                                             End Sub)
                           p.btnOK.PerformClick()
                       End Sub)
            Main.LogInToolStripMenuItem.PerformClick()
            If Badge = "9999" Then
                Assert.Equal("Invalid Password", Refused)
                Assert.True(Main.pnlLogIn.Visible)
            End If
        Next
        Assert.Equal("Sam Ortiz", Main.lblUser.Text)
        Assert.False(Main.pnlLogIn.Visible)
    End Sub

    <Fact>
    Public Sub UserIsFoundInTheCopiedCacheWhenHostSqlIsDown()
        ' The host on the fixture's SQL port is used for the copy; a free port then cuts it off,
        ' so the user must come from the cache.
        Dim Lookup As New PaintedItemLookup(String.Format("Data Source=127.0.0.1,{0};Initial Catalog=CALVENEXSnapshot;User ID=station;Password=pw", S.SqlPort), Path.Combine(S.Dir, "cache"))
        Assert.True(Lookup.CopyHostTable())
        Lookup.CoreSqlConnectString = String.Format("Data Source=127.0.0.1,{0};Initial Catalog=CALVENEXSnapshot;User ID=station;Password=pw", FreePort())
        Dim User As CALVENEXUser = Nothing, FromHost As Boolean = True, Stamp As Date
        Assert.True(Lookup.LookupUser("1002", User, FromHost, Stamp))
        Assert.False(FromHost)
        Assert.Equal("Sam Ortiz", User.EmployeeName)
    End Sub

    <Fact>
    Public Sub ReadTagsListsCountsFadesClearsAndStops()
        Assert.True(S.Scan("1001", "Pat Miller"))
        ' Two tags are placed in the field before reading starts.
        File.WriteAllText(S.Field, "E28011002000100012340001 3000AAAAAAAAAAAAAAAAAAAAAAAA" & vbLf & "E28011002000100012340002 3000BBBBBBBBBBBBBBBBBBBBBBBB" & vbLf)
        Main.btnMenuReadTag.PerformClick()
        Main.btnReadTagsStartStop.PerformClick()
        Dim Items As ListView.ListViewItemCollection = Main.lvwInventory.Items
        ' The third column is a read count, so each tag must have been read more than once.
        Assert.True(S.WaitFor(Function() Items.Count = 2 AndAlso Items.Cast(Of ListViewItem).All(Function(i) CInt(i.SubItems(2).Text) > 1)))
        Assert.Equal("2", Main.lblReadTagCount.Text)
        File.WriteAllText(S.Field, "E28011002000100012340001 3000AAAAAAAAAAAAAAAAAAAAAAAA" & vbLf)
        Dim Gone As ListViewItem = Items.Find("BBBBBBBBBBBBBBBBBBBBBBBB", False)(0)
        ' With tag B gone from the field, its row fades: its blue part drops below 255, while tag
        ' A's row stays white.
        Assert.True(S.WaitFor(Function() Gone.BackColor.B < 255, 15))
        Assert.Equal(Color.White, Items.Find("AAAAAAAAAAAAAAAAAAAAAAAA", False)(0).BackColor)
        Main.btnClearInventory.PerformClick()
        ' Clearing while still reading only empties the list until tag A is read again.
        Assert.True(S.WaitFor(Function() Items.Count = 1)) ' still reading: the tag in the field comes back
        Main.btnReadTagsStartStop.PerformClick()
        Main.btnClearInventory.PerformClick()
        ' After stopping and clearing, 1.5 s of pumping lets any late reads arrive before the list
        ' is checked empty.
        S.WaitFor(Function() False, 1.5)
        Assert.Equal(0, Items.Count)
        Assert.Equal("0", Main.lblReadTagCount.Text)
    End Sub

    <Fact>
    Public Sub EmployeeTagIsWrittenForTheLoggedInUser()
        Assert.True(S.Scan("1001", "Pat Miller"))
        ' An all-zero tag line gives the writer a tag to write over.
        File.WriteAllText(S.Field, "E28011002000100012340009 3000000000000000000000000000" & vbLf)
        Main.btnMenuEmployeeTag.PerformClick()
        Main.btnEmployeeWriteTag.PerformClick()
        Assert.True(S.WaitFor(Function() Main.lblEmployeeStatus.Text.StartsWith("Tag Created")))
        ' The written tag replaces the second field of the line: "3000" followed by the user's
        ' employee hex.
        Assert.Equal("3000" & New CALVENEXEmployee("1001").GetHexStringFull(), File.ReadAllText(S.Field).Split(" "c)(1))
    End Sub

    <Fact>
    Public Sub BayTagNeedsABayNumberAndIsWritten()
        Assert.True(S.Scan("1001", "Pat Miller"))
        File.WriteAllText(S.Field, "E28011002000100012340009 3000000000000000000000000000" & vbLf)
        Main.btnMenuBayTag.PerformClick()
        ' Each of these bay numbers must keep the write button disabled.
        For Each Bad In {"12", "A1B123", ""}
            Main.txtBayNumber.Text = Bad
            Assert.False(Main.btnBayWriteTag.Enabled, Bad)
        Next
        Main.txtBayNumber.Text = "A1B12"
        Assert.True(Main.btnBayWriteTag.Enabled)
        Main.btnBayWriteTag.PerformClick()
        ' The label must show the tag URI built from the bay number.
        Assert.True(S.WaitFor(Function() Main.lblBayResult.Text = "Tag Created urn:epc:tag:calvenex-bay:A.1B.12.0.0.0"))
        ' The field's tag must no longer hold the all-zero value written above.
        Assert.NotEqual("3000000000000000000000000000", File.ReadAllText(S.Field).Split(" "c)(1))
    End Sub
End Class
