Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Recoding_Station
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN
Imports Xunit

''' <summary>
''' The station's main form run on its own UI thread as the program runs it, against the host
''' stand-in (own process, free ports, new database), the simulated reader (a field file) and the
''' badge scanner stand-in; an operator is logged in by a badge scan. Dialogs are answered as an
''' operator would: the password box gets Password, a message box its first button.
''' </summary>
Public Class StationFixture
    Implements IDisposable
    ''' <summary>
    ''' Each fixture gets its own temporary folder under a new GUID, so its field file and host
    ''' database do not collide with those of another run.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "jobs11-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The simulated reader is pointed at this file through RFID_FIELD_FILE. Tests write tag lines
    ''' into it to put tags in range, and read it back to see what the station wrote to them.
    ''' </summary>
    Public ReadOnly Field As String = Path.Combine(Dir, "field.txt")
    ''' <summary>
    ''' Answer fills this on the UI thread while test threads read it, so it is a concurrent queue.
    ''' Each entry is a dialog's caption, a colon, then its labels' texts joined by spaces.
    ''' </summary>
    Public ReadOnly Dialogs As New Concurrent.ConcurrentQueue(Of String)
    ''' <summary>
    ''' Typed into every password box that Answer finds, so a test sets it before the click that
    ''' asks for a password.
    ''' </summary>
    Public Password As String
    Public Main As frmMain
    Public SqlConnect As String
    ''' <summary>
    ''' Both child processes are killed in Dispose, or in New if start-up fails.
    ''' </summary>
    Private ReadOnly Host, Scanner As Process
    Private ReadOnly Settings As String = Path.Combine(Globals.GetCommonAppDataPath(), "StationConfig.xml")
    ''' <summary>
    ''' Holds the settings file's text from before the run, or Nothing when there was no file, so
    ''' Dispose can restore it or delete the file.
    ''' </summary>
    Private ReadOnly Saved As String

    ''' <summary>
    ''' Runs a program from the test output folder under mono, quoting its path so spaces survive.
    ''' Standard output and input are redirected so the fixture can wait for the program's first
    ''' line and feed it input.
    ''' </summary>
    Private Shared Function Mono(ByVal Exe As String, ByVal Args As String) As Process
        Return Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Exe) & """ " & Args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardInput = True})
    End Function

    Public Sub New()
        Directory.CreateDirectory(Dir)
        ' The field starts empty, so no tag is in range until a test writes one.
        File.WriteAllText(Field, "")
        Saved = If(File.Exists(Settings), File.ReadAllText(Settings), Nothing)
        ' Three ports are taken before either process starts: two for the host and one for the
        ' scanner.
        Dim WcfPort As Integer = FreePort(), SqlPort As Integer = FreePort(), ScanPort As Integer = FreePort()
        Host = Mono("CabineTRACKHost.exe", String.Format("--wcf-port {0} --sql-port {1} --db ""{2}""", WcfPort, SqlPort, Path.Combine(Dir, "host.db")))
        Scanner = Mono("BadgeScanner.exe", ScanPort.ToString())
        ' A constructor that throws leaves no object to dispose, so a failed start kills both
        ' processes here and rethrows.
        Try
            Start(WcfPort, SqlPort, ScanPort)
        Catch
            Host.Kill() : Scanner.Kill()
            Throw
        End Try
    End Sub

    Private Sub Start(ByVal WcfPort As Integer, ByVal SqlPort As Integer, ByVal ScanPort As Integer)
        ' Blocks until each process writes its first line of output; nothing else is read from
        ' them afterwards.
        Host.StandardOutput.ReadLine()
        Scanner.StandardOutput.ReadLine()
        ' Used only by History, which reaches the host's SQL port with a SQL log-in rather than
        ' integrated security.
        SqlConnect = String.Format("Data Source=127.0.0.1,{0};Initial Catalog=CabineTRACK;User ID=station;Password=pw", SqlPort)
        Environment.SetEnvironmentVariable("RFID_FIELD_FILE", Field)
        ' Environment variables are process-wide, so frmMain sees this device list. It has two
        ' entries separated by a semicolon, and the first ends with the scanner's port.
        Environment.SetEnvironmentVariable("FTDI_DEVICES", "0x1001,0x04036001,BS0001,USB badge receiver," & ScanPort & ";0x1002,0x0403A629,RG0001,RFID reader")
        ' Set before frmMain is built so that its start-up reads them. The second and fourth
        ' resource codes hold hashes of "kill2" and "multi4", the passwords the kill fact types.
        With App.Configuration
            .HostIPAdrs = "127.0.0.1" : .HostPort = WcfPort : .SQLDataSource = "127.0.0.1," & SqlPort : .SQLIntegratedSecurity = False
            .RG900_SerialNumber = "RG0001" : .BadgeReaderIsUSB = True : .BadgeReaderComPort = "4097" : .RecodeReasonRequired = True
            .InstalledResourceCode2 = Security.EncryptStringMD5("kill2") : .InstalledResourceCode4 = Security.EncryptStringMD5("multi4")
            .MultiTagScanning = False
        End With
        ' frmMain and its message loop get their own thread, so test methods can block and wait
        ' while the window keeps pumping; every later access goes through Invoke or BeginInvoke.
        Dim UiThread As New Thread(Sub()
                                 Main = New frmMain()
                                 ' Created on the UI thread, so Tick runs there every 200 ms,
                                 ' including inside the message loop of a modal dialog.
                                 Dim t As New Windows.Forms.Timer With {.Interval = 200, .Enabled = True}
                                 AddHandler t.Tick, AddressOf Answer
                                 Application.Run(Main)
                             End Sub)
        ' WinForms needs a single-threaded apartment on the thread that runs the form.
        UiThread.SetApartmentState(ApartmentState.STA)
        UiThread.Start()
        ' Main is assigned on the other thread, and Invoke needs a window handle, so both must
        ' exist before anything is marshalled.
        Assert.True(SpinWait.SpinUntil(Function() Main IsNot Nothing AndAlso Main.IsHandleCreated, 30000))
        ' Waits up to 90 seconds for both status lights to turn LimeGreen before any log-in is
        ' attempted.
        Assert.True(WaitFor(Function() Main.tsslRG900Status.BackColor = Color.LimeGreen AndAlso Main.tsslHostStatus.BackColor = Color.LimeGreen, 90))
        ' The badge reader connects on its own thread: scanned again until the log-in shows.
        For i As Integer = 1 To 15
            ' Writes badge number "1001" to the scanner's input, then waits up to 2 seconds for
            ' the log-in panel to hide. It makes at most 15 tries.
            Scanner.StandardInput.WriteLine("1001")
            If WaitFor(Function() Not Main.pnlLogIn.Visible, 2) Then Exit For
        Next
        ' Read through Ui, because the label belongs to the UI thread.
        Assert.Equal("Pat Miller", Ui(Function() Main.lblUser.Text))
    End Sub

    ''' <summary>On the UI thread: answers the open dialogs, noting their texts.</summary>
    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        ' Works from a copy, because clicking or closing a form changes OpenForms during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f Is Main Then Continue For
            Dim p As frmEnterPassword = TryCast(f, frmEnterPassword)
            If p IsNot Nothing Then
                p.txtPassword.Text = Password
                p.btnOK.PerformClick()
                Continue For
            End If
            ' Noted before clicking, because the click may close the form and dispose its labels.
            Dialogs.Enqueue(f.Text & ": " & String.Join(" ", f.Controls.OfType(Of Label)().Select(Function(l) l.Text)))
            ' The leftmost button stands for the first button. A form with no button is closed
            ' instead.
            Dim b As Button = f.Controls.OfType(Of Button)().OrderBy(Function(x) x.Left).FirstOrDefault()
            If b IsNot Nothing Then b.PerformClick() Else f.Close()
        Next
    End Sub

    ''' <summary>
    ''' Runs Fn on the UI thread and blocks until it returns. Invoke returns Object, hence the cast.
    ''' </summary>
    Public Function Ui(Of T)(ByVal Fn As Func(Of T)) As T
        Return CType(Main.Invoke(Fn), T)
    End Function

    Public Sub Run(ByVal Action As Action)
        Main.Invoke(Action)
    End Sub

    ''' <summary>Clicks as the operator does once no dialog is open; dialogs the click opens are answered meanwhile.</summary>
    Public Sub Click(ByVal b As Button)
        ' Waits up to 10 seconds for Main to be the only open form, so that no dialog is pending.
        ' BeginInvoke then queues the click without blocking the test thread on any modal dialog
        ' the click opens.
        Assert.True(WaitFor(Function() Application.OpenForms.Count = 1, 10))
        Main.BeginInvoke(New MethodInvoker(AddressOf b.PerformClick))
    End Sub

    Public Function WaitFor(ByVal Cond As Func(Of Boolean), ByVal Seconds As Integer) As Boolean
        ' Each poll marshals Cond to the UI thread. SpinUntil returns False on timeout, and
        ' callers pass that to Assert.True.
        Return SpinWait.SpinUntil(Function() Ui(Cond), Seconds * 1000)
    End Function

    ''' <summary>A field file line of a 128-bit item tag (TID from the serial number).</summary>
    Public Shared Function TagLine(ByVal Code As ProcessCodes, ByVal Item As String, ByVal Serial As UShort) As String
        ' The serial ends the first field as four hex digits, so serial 201 gives "00C9". After
        ' the space come "4000" and the tag's full hex.
        Return String.Format("E2801100200010001234{0:X4} 4000{1}", Serial, Tag(Code, Item, Serial).GetHexStringFull)
    End Function

    Public Shared Function Tag(ByVal Code As ProcessCodes, ByVal Item As String, ByVal Serial As UShort) As CALVENEX128
        ' Everything but the process code, item and serial is fixed. The history checks below
        ' build the tag with code 0 even for tags written with other codes.
        Return New CALVENEX128(FilterValues.Component, Code, Item, 1, 1, 1, New Date(2026, 12, 14), 1, Serial)
    End Function

    ''' <summary>The tag's observations in the host database (type and reason), as the station's DBManager reads them.</summary>
    Public Function History(ByVal Tag As IAWCTag) As String()
        Dim l As List(Of TagObservation) = Nothing
        Dim db As New DBManager(SqlConnect)
        ' Returns an empty array when the query fails. Otherwise each entry is the observation
        ' type text, a space and the location code, as in "Kill KDM".
        If Not db.GetTagHistory(Tag.UniqueId, l) Then Return {}
        db.CloseDatabase()
        Return l.Select(Function(o) o.ObsTypeAsString & " " & o.LocationCode).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' The form is closed on its own thread. Finally still kills the processes and restores
            ' the settings file if that close throws.
            If Main IsNot Nothing Then Run(Sub() Main.Close())
        Finally
            Host.Kill()
            Scanner.Kill()
            If Saved Is Nothing Then File.Delete(Settings) Else File.WriteAllText(Settings, Saved)
        End Try
    End Sub
End Class

''' <summary>
''' All facts in this class share one StationFixture: one host, one scanner and one logged-in
''' window. Mode, tab and settings therefore carry over from one fact to the next.
''' </summary>
Public Class JobsKillRepairPaintTests
    Implements IClassFixture(Of StationFixture)
    Private ReadOnly S As StationFixture
    Private ReadOnly M As frmMain

    Public Sub New(ByVal Fixture As StationFixture)
        S = Fixture
        M = S.Main
    End Sub

    Private Sub Mode(ByVal b As Button, ByVal Tab As Integer)
        S.Click(b)
        ' A mode counts as active once its tab is selected and its menu button has turned
        ' LightGreen, within 20 seconds.
        Assert.True(S.WaitFor(Function() M.tbcModes.SelectedIndex = Tab AndAlso b.BackColor = Color.LightGreen, 20))
    End Sub

    Private Sub Pick(ByVal cb As ComboBox, ByVal Text As String)
        ' FindString gives the first item that starts with Text, or -1, which clears the
        ' selection.
        S.Run(Sub() cb.SelectedIndex = cb.FindString(Text))
    End Sub

    <Fact>
    Public Sub KillOneTagThenSelectedTagsOfTheGridAndAWrongPasswordKeepsTheTabClosed()
        Mode(M.btnMenuRepairTag, 3)
        S.Password = "wrong"
        S.Click(M.btnMenuKillTag)
        ' The assert's message lists every noted dialog, so a failure shows what did open.
        Assert.True(SpinWait.SpinUntil(Function() S.Dialogs.Any(Function(d) d.StartsWith("Incorrect Password")), 10000), String.Join("|", S.Dialogs))
        ' The refused password leaves Repair active on tab 3.
        Assert.True(S.WaitFor(Function() M.btnMenuRepairTag.BackColor = Color.LightGreen, 5))
        Assert.Equal(3, S.Ui(Function() M.tbcModes.SelectedIndex))

        S.Password = "kill2"
        ' "kill2" matches the second resource code, and Kill is tab 1.
        Mode(M.btnMenuKillTag, 1)
        Pick(M.cbKillReasonCode, "KDM")
        File.WriteAllText(S.Field, StationFixture.TagLine(ProcessCodes.Double, "DF0630OAK", 201))
        S.Click(M.btnKillScanTag)
        ' Scanning one tag shows its text in the label and enables Kill.
        Assert.True(S.WaitFor(Function() M.lblKillTagId.Text = StationFixture.Tag(ProcessCodes.Double, "DF0630OAK", 201).ToString AndAlso M.btnKillTag.Enabled, 10))
        S.Click(M.btnKillTag)
        Assert.True(S.WaitFor(Function() M.lblKillMessage.Text = "SUCCESS!", 10))
        ' After the kill, the tag's field line is expected to end with this suffix.
        Assert.EndsWith(" 1 1234567800000000", File.ReadAllText(S.Field).Trim())
        ' Polled for up to 20 seconds, because the observation may reach the host database later
        ' than the label changes.
        Assert.True(SpinWait.SpinUntil(Function() S.History(StationFixture.Tag(0, "DF0630OAK", 201)).Contains("Kill KDM"), 20000))

        S.Password = "multi4"
        S.Click(M.btnEnableMultiKill)
        Assert.True(S.WaitFor(Function() M.btnEnableMultiKill.BackColor = Color.LightGreen AndAlso M.btnKillScanTag.Enabled, 10))
        ' Three tags in range, with serials 202 to 204.
        File.WriteAllLines(S.Field, {202, 203, 204}.Select(Function(n) StationFixture.TagLine(ProcessCodes.Double, "DF0630OAK", CUShort(n))))
        S.Click(M.btnKillScanTag)
        Assert.True(S.WaitFor(Function() M.dgvTags.Rows.Count = 3, 10))
        ' Shared code: a code set in one row goes to every row, whichever cell is current.
        Dim Code As String = S.Ui(Function() CType(M.colCode.DataSource, List(Of String)).Last())
        S.Run(Sub()
                  CType(M.Controls.Find("chkShareCode", True)(0), CheckBox).Checked = True
                  ' Row 0 is current while row 2 is edited, so the copy to every row does not
                  ' depend on which cell is current.
                  M.dgvTags.CurrentCell = M.dgvTags.Rows(0).Cells(0)
                  M.dgvTags.Rows(2).Cells(2).Value = Code
              End Sub)
        Assert.Equal({Code, Code, Code}, S.Ui(Function() M.dgvTags.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(2).Value)).ToArray()))
        S.Run(Sub() CType(M.Controls.Find("chkSelectAll", True)(0), CheckBox).Checked = True)
        ' Selecting all and then unticking row 1 leaves serials 202 and 204 to kill.
        S.Run(Sub() M.dgvTags.Rows(1).Cells(0).Value = False)
        S.Click(M.btnKillTag)
        Assert.True(S.WaitFor(Function() M.lblKillMessage.Text = "2 of 3 items completed in this log.", 15))
        ' Skips the space and the 36 characters the fixture wrote after it ("4000" plus 32 hex
        ' digits), leaving only what the kill added. The unticked serial 203 yields an empty
        ' string.
        Assert.Equal({" 1 1234567800000000", "", " 1 1234567800000000"},
                     File.ReadAllLines(S.Field).Select(Function(l) l.Substring(l.IndexOf(" "c) + 37)))
        ' Serial 204 gets exactly one observation, and the skipped serial 203 gets none.
        Assert.True(SpinWait.SpinUntil(Function() S.History(StationFixture.Tag(0, "DF0630OAK", 204)).Length = 1, 20000))
        Assert.Empty(S.History(StationFixture.Tag(0, "DF0630OAK", 203)))

        ' A listed tag that has left the field while another is there: its kill fails.
        S.Click(M.btnEnableMultiKill)
        Assert.True(S.WaitFor(Function() M.btnEnableMultiKill.BackColor = Color.LightGreen AndAlso M.btnKillScanTag.Enabled, 10))
        ' Only serial 205 is in range when the list is built.
        File.WriteAllText(S.Field, StationFixture.TagLine(ProcessCodes.Double, "DF0630OAK", 205))
        S.Click(M.btnKillScanTag)
        Assert.True(S.WaitFor(Function() M.dgvTags.Rows.Count = 1, 10))
        S.Run(Sub() M.dgvTags.Rows(0).Cells(0).Value = True)
        ' Swapping the field to serial 206 before Kill leaves the listed tag out of range.
        File.WriteAllText(S.Field, StationFixture.TagLine(ProcessCodes.Double, "DF0630OAK", 206))
        S.Click(M.btnKillTag)
        Assert.True(S.WaitFor(Function() CStr(M.dgvTags.Rows(0).Cells(3).Value).StartsWith("FAILED") AndAlso M.lblKillMessage.Text = "0 of 1 items completed in this log.", 10))
    End Sub

    <Fact>
    Public Sub RepairRewritesAFinishTagWithOnePreFinishObservationAndRefusesTheOtherCases()
        ' Every case starts on the Repair tab, index 3.
        Mode(M.btnMenuRepairTag, 3)
        ' Each field content maps to the message expected in the tag-id label or the status label.
        ' The outcome for each serial depends on the observations the host database holds for it.
        Dim Cases As New Dictionary(Of String, String) From {
            {"", "No tags in the vicinity."},
            {StationFixture.TagLine(ProcessCodes.Double, "DR1530MPLC", 101) & vbLf & StationFixture.TagLine(ProcessCodes.Double, "DR1530MPLC", 102), "Multiple tags present, remove until only one."},
            {StationFixture.TagLine(ProcessCodes.Double, "DR1530MPLC", 101), "No prefinish observation."},
            {StationFixture.TagLine(ProcessCodes.Double, "DR1530MPLC", 102), "Too many finish observations."},
            {StationFixture.TagLine(ProcessCodes.Double, "DR1530MPLC", 104), "No coresponding prefinish hanger."}}
        For Each c In Cases
            File.WriteAllText(S.Field, c.Key)
            ' Resetting the status to "?" keeps the previous case's text from satisfying this
            ' case's wait.
            S.Run(Sub() M.lblRFTStatus.Text = "?")
            S.Click(M.btnRFTScan)
            ' The case text is the assert message, so a failure names its case.
            Assert.True(S.WaitFor(Function() M.lblRFTTagId.Text = c.Value OrElse (M.lblRFTStatus.Text = c.Value AndAlso Not M.btnRFTRepair.Enabled), 10), c.Value)
        Next
        Dim Source As String = App.Configuration.SQLDataSource
        ' The field still holds serial 104 from the last case.
        App.Configuration.SQLDataSource = "127.0.0.1,1" ' the history's own connection finds no host SQL
        S.Click(M.btnRFTScan)
        Assert.True(S.WaitFor(Function() M.lblRFTStatus.Text = "Could Not query the tag history.", 20))
        ' Restored so that later scans and facts reach the host SQL again.
        App.Configuration.SQLDataSource = Source

        File.WriteAllText(S.Field, StationFixture.TagLine(ProcessCodes.Double, "DR1530MPLC", 103))
        S.Click(M.btnRFTScan)
        Assert.True(S.WaitFor(Function() M.btnRFTRepair.Enabled AndAlso M.lblRFTStatus.Text = "Valid tag to repair.", 10))
        S.Click(M.btnRFTRepair)
        Assert.True(S.WaitFor(Function() M.lblRFTStatus.Text = "Tag updated.", 10))
        S.Click(M.btnRFTScan)
        Assert.True(S.WaitFor(Function() M.lblRFTStatus.Text = "Tag has already been repaired." AndAlso Not M.btnRFTRepair.Enabled, 10))
        ' The repaired line must equal the line of the same tag rewritten with FinalRepair, once "
        ' 0" is removed from it.
        Assert.Equal(StationFixture.TagLine(ProcessCodes.FinalRepair, "DR1530MPLC", 103), File.ReadAllText(S.Field).Trim().Replace(" 0", ""))
        ' The history is looked up with a tag built from code 0 and item "DR1530MPL", and is
        ' expected to contain "Repair RPF".
        Assert.True(SpinWait.SpinUntil(Function() S.History(StationFixture.Tag(0, "DR1530MPL", 103)).Contains("Repair RPF"), 20000))
    End Sub

    <Fact>
    Public Sub PaintedRecodeRecodesFinishTagsOfTheColourCountsThemForTheShiftAndStops()
        ' Painted Recode is tab 5.
        Mode(M.btnMenuPaintedRecode, 5)
        ' Colour items show as code, space and name, so "CH" picks "CH Cherry".
        Assert.Contains("CH Cherry", S.Ui(Function() M.cmbPaintColorCode.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray()))
        Pick(M.cmbPaintColorCode, "CH")
        S.Run(Sub() M.txtPaintQty.Text = "2")
        ' The shift count is compared relative to its value here, since earlier facts may have
        ' changed it.
        Dim Before As Integer = App.Configuration.LastPaintShiftCount
        ' Three finish tags with code 0: serials 301 and 303 of "DR1530MPL", and serial 302 of
        ' "DF0630OAK".
        File.WriteAllLines(S.Field, {StationFixture.TagLine(0, "DR1530MPL", 301), StationFixture.TagLine(0, "DF0630OAK", 302), StationFixture.TagLine(0, "DR1530MPL", 303)})
        S.Click(M.btnFIStartProduction)
        ' Once the quantity of 2 is reached, the run stops by itself and the Stop button hides.
        Assert.True(S.WaitFor(Function() M.lblPaintCountStatus.Text = "Recoded 2 of 2" AndAlso Not M.btnFIStopProduction.Visible, 20))
        ' Only the two "DR1530MPL" lines change, to code Double and item "DR1530MPLC". Serial 302,
        ' of another item, is left alone.
        Assert.Equal({StationFixture.TagLine(ProcessCodes.Double, "DR1530MPLC", 301), StationFixture.TagLine(0, "DF0630OAK", 302), StationFixture.TagLine(ProcessCodes.Double, "DR1530MPLC", 303)},
                     File.ReadAllLines(S.Field).Select(Function(l) l.Replace(" 0", "")))
        Assert.Equal(Before + 2, App.Configuration.LastPaintShiftCount)
        Assert.Equal((Before + 2).ToString, S.Ui(Function() M.lblPaintShiftCount.Text))
        Assert.True(SpinWait.SpinUntil(Function() S.History(StationFixture.Tag(0, "DR1530MPL", 303)).Contains("Repair PNT"), 20000))

        ' No tag in range still has code 0 and the chosen item, so a run of 5 stays open with the
        ' settings panel locked until Stop is clicked.
        S.Run(Sub() M.txtPaintQty.Text = "5")
        S.Click(M.btnFIStartProduction)
        Assert.True(S.WaitFor(Function() M.btnFIStopProduction.Visible AndAlso Not M.pnlPaintConfig.Enabled, 10))
        S.Click(M.btnFIStopProduction)
        Assert.True(S.WaitFor(Function() Not M.btnFIStopProduction.Visible AndAlso M.pnlPaintConfig.Enabled, 10))
    End Sub
End Class
