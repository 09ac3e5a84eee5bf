Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Windows.Forms
Imports CabineTRACKHost
Imports Recoding_Station
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN
Imports Xunit

''' <summary>
''' Recode, initialize and rewrite as an operator runs them: frmMain with the host stand-in, the
''' simulated reader on a field file and the badge scanner; dialogs are answered as they open.
''' </summary>
Public Class JobsRecodeInitTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each fact, so these shared values (folder, field file,
    ''' settings file, ports) last the whole class while instance fields start fresh each time.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "jobs10b-" & Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly Field As String = Path.Combine(Dir, "field.txt")
    Private Shared ReadOnly ConfigFile As String = Path.Combine(Dir, "StationConfig.xml")
    Private Shared ReadOnly SqlPort As Integer = FreePort(), WcfPort As Integer = FreePort()
    ''' <summary>
    ''' Open sets these three. Dispose checks each for Nothing because one fact never calls Open.
    ''' </summary>
    Private F As frmMain, Scanner As Process, Closer As Windows.Forms.Timer
    Private Password As String
    Private ReadOnly Passwords As New Queue(Of String) ' answered before Password, one a box
    ''' <summary>
    ''' The caption and label texts of each non-password box, in the order the boxes were closed.
    ''' </summary>
    Private ReadOnly Messages As New List(Of String)

    ''' <summary>
    ''' The host database, TDS server and WCF service start once and serve every fact in the class.
    ''' </summary>
    Shared Sub New()
        Directory.CreateDirectory(Dir)
        HostDb.Open(Path.Combine(Dir, "host.db"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Seed.sql"))
        Call New TdsServer(IPAddress.Loopback, SqlPort).Start()
        CabineTRACKService.Open("127.0.0.1", WcfPort)
    End Sub

    ''' <summary>Default settings in a file of the test's own, pointed at the stand-ins.</summary>
    Private Shared Sub Settings(ByVal HostPort As Integer)
        OwnSettings(ConfigFile)
        With App.Configuration
            .SetDefaults()
            .HostPort = HostPort : .SQLDataSource = "127.0.0.1," & SqlPort : .RG900_SerialNumber = "RG0001"
            .BadgeReaderIsUSB = True : .BadgeReaderComPort = "4097" : .CALVENEX96_PlantCode = 1 : .CALVENEX96_StationId = 1
            .InstalledResourceCode = Security.EncryptStringMD5("pw1") : .InstalledResourceCode2 = Security.EncryptStringMD5("pw2")
        End With
    End Sub

    ''' <summary>Starts the scanner and the window with the given field, and logs badge 1001 in.</summary>
    Private Sub Open(ByVal HostPort As Integer, ByVal ParamArray Tags() As String)
        ' HostPort decides the log-on: WcfPort reaches the service, while any other free port
        ' leaves the station with no host.
        Settings(HostPort)
        File.WriteAllLines(Field, Tags)
        Environment.SetEnvironmentVariable("RFID_FIELD_FILE", Field)
        Dim Port As Integer = FreePort()
        Environment.SetEnvironmentVariable("FTDI_DEVICES", "0x1001,0x04036001,BS0001,USB badge receiver," & Port)
        Scanner = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BadgeScanner.exe") & """ " & Port) With
                                {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        Scanner.StandardOutput.ReadLine()
        ' Dialogs are answered from the test thread's message loop, which Wait pumps with
        ' DoEvents.
        Closer = New Windows.Forms.Timer With {.Interval = 100}
        AddHandler Closer.Tick, AddressOf AnswerDialogs
        Closer.Start()
        F = New frmMain
        F.Show()
        Wait(Function() F.btnReadTagsStartStop.Enabled, "reader")
        ' Skipped when the host is unreachable, because no log-on will ever show then.
        Wait(Function() HostPort <> WcfPort OrElse F.lblTagDataValue.Text.StartsWith("MFR"), "log-on")
        Dim Tries As Integer = 0 ' scans reach the window only once its badge reader is connected
        Wait(Function()
                 Tries += 1
                 ' Writes badge "1001" on polls 1, 51, 101 and so on, roughly once a second, until
                 ' the user label shows the name.
                 If Tries Mod 50 = 1 Then Scanner.StandardInput.WriteLine("1001")
                 Return F.lblUser.Text = "Pat Miller"
             End Function, "badge")
    End Sub

    ''' <summary>A password box gets Password and OK; any other box is noted and closed.</summary>
    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each d As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' Hidden forms are skipped, and so is the main window.
            If d Is F OrElse Not d.Visible Then Continue For
            If TypeOf d Is frmEnterPassword Then
                DirectCast(d, frmEnterPassword).txtPassword.Text = If(Passwords.Count > 0, Passwords.Dequeue(), Password)
                DirectCast(d, frmEnterPassword).btnOK.PerformClick()
            Else
                Messages.Add(String.Join(" ", {d.Text}.Concat(d.Controls.OfType(Of Label)().Select(Function(l) l.Text))))
                d.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pumps messages every 20 ms until Done holds, and fails with What after 30 seconds.
    ''' </summary>
    Private Shared Sub Wait(ByVal Done As Func(Of Boolean), Optional ByVal What As String = "timed out")
        Dim Sw As Stopwatch = Stopwatch.StartNew()
        While Not Done()
            Assert.True(Sw.ElapsedMilliseconds < 30000, What)
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>Field file lines: Count tags of an item, serials from Serial on.</summary>
    Private Shared Function Tags(ByVal Item As String, ByVal Count As Integer, ByVal Serial As Integer) As String()
        ' Serials run from Serial for Count tags, so Tags(x, 4, &H100) gives 256 to 259. The first
        ' field holds the serial as eight hex digits.
        Return Enumerable.Range(Serial, Count).Select(Function(s) String.Format("E280110020001000{0:X8} 4000{1}", s,
            New CALVENEX128(FilterValues.AllOthers, ProcessCodes.Single, Item, 1, 2, 9, #12/1/2026#, 1, CUShort(s)).GetHexStringFull())).ToArray()
    End Function

    Private Shared Function FieldTags() As List(Of IAWCTag)
        FieldTags = New List(Of IAWCTag)
        For Each Line As String In File.ReadAllLines(Field)
            Dim E As EPCEncoding = Nothing
            ' The second field without its first four characters, "4000", is parsed as the tag's
            ' EPC.
            Assert.True(EPCEncodingFactory.TryParse(Line.Split(" "c)(1).Substring(4), E), Line)
            FieldTags.Add(CType(E, IAWCTag))
        Next
    End Function

    Private Shared Function HostCount(ByVal Where As String) As Long
        ' Where is joined to the SQL as text. The count is the first cell of the first result
        ' table.
        Return CLng(HostDb.Execute("SELECT COUNT(*) FROM TagObservation WHERE " & Where, Nothing)(0).Rows(0)(0))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If F IsNot Nothing Then F.Close() : F.Dispose()
        If Closer IsNot Nothing Then Closer.Dispose()
        If Scanner IsNot Nothing Then Scanner.Kill()
    End Sub

    <Fact>
    Public Sub RecodeChecksTheNewItemAndRecodesThatManyTagsOfTheCurrentItem()
        ' One tag, serial &H100, is in range.
        Open(WcfPort, Tags("DR1530MPL", 1, &H100))
        F.btnRecodeRead.PerformClick()
        Wait(Function() F.txtRecodeCurrentItemNumber.Text = "DR1530MPL")
        Assert.Equal("Door 15x30 maple raised", F.lblRecodeCurrentItemNumDescription.Text)
        ' Refused: an unknown number, an item with no painted pair for the current one, a
        ' quantity out of range, no reason while reasons are required.
        For Each Bad As String In {"ZZ9999", "DF0630OAK"}
            F.txtRecodeNewItemNumber.Text = Bad
            ' Start stays disabled for an unknown number and for an item with no painted pair.
            Assert.False(F.btnRecodeStartStop.Enabled, Bad)
        Next
        App.Configuration.CW_ProductGroupEnabled = True : App.Configuration.CW_ProductGroupCriteria = "panel"
        F.txtRecodeNewItemNumber.Focus()
        F.txtRecodeNewItemNumber.Text = "DR1530MPLC"
        F.txtRecodeQty.Focus() ' leaving the number: a door is not a panel, so the warning shows
        Wait(Function() Messages.Any(Function(m) m.Contains(App.Configuration.CW_WarningMessage)), "warning")
        App.Configuration.CW_ProductGroupEnabled = False
        Assert.Equal("Door 15x30 maple cherry stain", F.lblRecodeNewItemNumDescription.Text)
        ' 10000 is outside the accepted quantity range.
        F.txtRecodeQty.Text = "10000"
        Assert.False(F.btnRecodeStartStop.Enabled)
        F.txtRecodeQty.Text = "3"
        F.cbRecodeReasonCode.SelectedIndex = -1
        Assert.False(F.btnRecodeStartStop.Enabled)
        F.cbRecodeReasonCode.SelectedIndex = 0
        Assert.True(F.btnRecodeStartStop.Enabled)

        ' Four tags of the current item (serials &H100 to &H103) and one of another item. With a
        ' quantity of 3, exactly three should be recoded.
        File.WriteAllLines(Field, Tags("DR1530MPL", 4, &H100).Concat(Tags("DF0630OAK", 1, &H110)))
        F.btnRecodeStartStop.PerformClick()
        Wait(Function() HostCount("ObservationType = 'Modified' AND Code3 = 'DR1530MPL' AND LocationCode = 'DMG'") = 3, "recoded")
        Assert.Equal(3, F.lsvRecodeRecords.Items.Cast(Of ListViewItem)().Count(Function(i) i.SubItems(2).Text = "Recode Successful"))
        Wait(Function() F.Cursor Is Cursors.Default, "write ended")
        Assert.DoesNotContain("Error writing tag", F.lblResultValue.Text) ' nothing on the Initialize page
        ' One "DR1530MPL" tag is still in range, as is the other item.
        Assert.Equal({"DF0630OAK", "DR1530MPL", "DR1530MPLC"}, FieldTags().Select(Function(t) t.ItemNumber).Distinct().OrderBy(Function(s) s))
        ' The three recoded tags now carry item "DR1530MPLC" and process code Glaze.
        Assert.Equal(3, FieldTags().Where(Function(t) t.ItemNumber = "DR1530MPLC" AndAlso t.ProcCode = ProcessCodes.Glaze).Count())
    End Sub

    <Fact>
    Public Sub InitializeWritesSerialisedTagsAndADuplicateDisablesItUntilThePassword()
        ' Each blank tag line differs only in i, written as three hex digits.
        Dim Blank As Func(Of Integer, String) = Function(i) String.Format("E28011002000100000000{0:X3} 3000000000000000000000000000", i)
        Open(WcfPort, Blank(1))
        F.btnMenuInitTag.PerformClick()
        Assert.Equal(2, F.tbcModes.SelectedIndex)
        F.txtItemNumber.Text = "DR1530MPL" : F.txtComment.Text = "first run" : F.txtQuantity.Text = "2" : F.cbInitReasonCode.SelectedIndex = 0
        F.btnTagInitStartStop.PerformClick()
        F.btnWriteTag.PerformClick()
        Wait(Function() F.lblResultValue.Text = "Tag written successfully", "written")
        Dim T As IAWCTag = FieldTags()(0)
        ' The next id ends with a dot and the written serial plus one.
        Assert.True(F.lblNextTagId.Text = "Next Tag ID" AndAlso F.lblNextTagIdValue.Text.EndsWith("." & (T.SerialNumber + 1)), F.lblNextTagIdValue.Text)
        ' The written tag's shift and serial are saved as the last ones used.
        Assert.Equal({"DR1530MPL", "1", "1", App.Configuration.LastShiftNum.ToString(), App.Configuration.LastSerialNumber.ToString()},
                     {T.ItemNumber, T.PlantCode.ToString(), T.StationId.ToString(), T.Shift.ToString(), T.SerialNumber.ToString()})
        Assert.Contains("""LastSerialNumber"" value=""" & T.SerialNumber & """", File.ReadAllText(ConfigFile))
        Wait(Function() HostCount("ObservationType = 'Initialized' AND Comment = 'first run' AND LocationCode = 'NEW'") = 1)

        ' The host already holds the next tag, so its Initialize comes back as a duplicate.
        Dim NextId As ULong = New CALVENEX128(FilterValues.AllOthers, ProcessCodes.Single, "A1", T.MfrCode, T.PlantCode, T.StationId, T.ShiftDate, T.Shift, CUShort(T.SerialNumber + 1)).UniqueId
        HostDb.Execute("INSERT INTO TagObservation (TagUniqueId, Timestamp, ObservationType) VALUES (@id, '2026-01-01', 'Initialized')", New Dictionary(Of String, Object) From {{"@id", NextId.ToString()}})
        File.WriteAllLines(Field, {Blank(2)})
        F.btnWriteTag.PerformClick()
        Wait(Function() Messages.Any(Function(m) m.Contains("Duplicate Tag Produced")))
        Assert.True(F.lblTagInitDisabled.Visible)
        Assert.Contains("""InDuplicateTagDisableState"" value=""True""", File.ReadAllText(ConfigFile))
        ' "wrong" keeps the disable state and "pw1" clears it.
        For Each Pw As String In {"wrong", "pw1"}
            Password = Pw
            F.btnMenuInitTag.PerformClick()
            Assert.Equal(Pw = "wrong", App.Configuration.InDuplicateTagDisableState)
        Next
        Assert.False(F.lblTagInitDisabled.Visible)
        ' Disabled again while Init is the mode: a wrong password is asked for once and Init is left.
        App.Configuration.InDuplicateTagDisableState = True
        ' The queued "wrong" answers the only password box. Recode's button turning LightGreen
        ' shows that Init was left for Recode.
        Passwords.Enqueue("wrong")
        F.btnMenuInitTag.PerformClick()
        Assert.True(App.Configuration.InDuplicateTagDisableState)
        Assert.Equal(Drawing.Color.LightGreen, F.btnMenuRecodeTag.BackColor)
    End Sub

    <Fact>
    Public Sub InitializeIsRefusedWithoutAStationLogOn()
        ' A free port with nothing listening means no station log-on.
        Open(FreePort())
        F.btnMenuInitTag.PerformClick()
        Assert.Contains(Messages, Function(m) m.Contains("A station log on is required to initialize tags."))
        Assert.Equal(0, F.tbcModes.SelectedIndex)
        ' The password clears a duplicate's disable state; the log-on is still missing, so Init stays refused.
        App.Configuration.InDuplicateTagDisableState = True : Password = "pw1"
        F.btnMenuInitTag.PerformClick()
        Assert.False(App.Configuration.InDuplicateTagDisableState)
        Assert.Equal(0, F.tbcModes.SelectedIndex)
    End Sub

    <Fact>
    Public Sub RewriteNeedsPasswordTwoAndRewritesTheScannedItemWithItsSubstitutionCode()
        Open(WcfPort, Tags("DR1530MPL", 1, &H200))
        For Each Pw As String In {"pw1", "pw2"}
            Password = Pw
            F.btnMenuRewrite.PerformClick()
            ' "pw1" leaves the tab at 0, and only "pw2" opens Rewrite, tab 8.
            Assert.Equal(If(Pw = "pw2", 8, 0), F.tbcModes.SelectedIndex)
        Next
        F.btnRWScanTag.PerformClick()
        Wait(Function() F.txtRWCurrentItemNumber.Text = "DR1530MPL")
        F.txtRWItemNumber.Text = "DF0630OAK"
        Assert.Equal("1", F.lblRWReasonCode.Text) ' the style differs, and the species too: the first difference counts
        F.txtRWQuantity.Text = "1"
        F.btnRWStartStop.PerformClick()
        ' The location code of the Modified observation is the reason code "1" shown above.
        Wait(Function() HostCount("ObservationType = 'Modified' AND Code3 = 'DR1530MPL' AND LocationCode = '1'") = 1)
        Assert.Equal("SUCCESS", F.lsvRWRecords.Items(0).SubItems(2).Text)
        Assert.Equal("DF0630OAK", FieldTags()(0).ItemNumber)
        Wait(Function() F.btnRWScanTag.Enabled, "scan again")
        File.WriteAllLines(Field, {"E28011002000100000000999 30002300AD14BA0FC80000000000"}) ' an employee tag
        F.btnRWScanTag.PerformClick()
        Wait(Function() F.lblRWCurrentItemNumDescription.Text.StartsWith("(Non-CT or unknown tag: "), "unknown tag")
    End Sub

    <Fact>
    Public Sub TagManagerCountsSerialsWithinAShiftAndStartsAgainInTheNext()
        Settings(WcfPort)
        ' Shifts start at 0:00, 8:00 and 16:00, so every time of day falls in one of them.
        Dim Shifts As New ShiftManager(TimeSpan.Zero, TimeSpan.FromHours(8), TimeSpan.FromHours(16))
        Dim Start As Date, Num As Integer
        Shifts.GetCurrentStartShiftDateTimeAndShift(Date.Now, Start, Num)
        ' 65534 as the last serial makes the next one 65535, the largest UShort.
        App.Configuration.LastStartShiftDateTime = Start : App.Configuration.LastShiftNum = Num : App.Configuration.LastSerialNumber = 65534
        Dim M As New TagManager(Shifts) With {.ItemNumber = "DR1530MPL"}
        Assert.Equal(65535, M.PeekNextTag().SerialNumber)
        Assert.Equal(65535, M.GetNextTag().SerialNumber)
        Assert.True(M.SerialNumberLimitReached)
        Assert.Contains("""LastSerialNumber"" value=""65535""", File.ReadAllText(ConfigFile))
        ' Past the limit, asking for another tag throws.
        Assert.Throws(Of Exception)(Sub() M.GetNextTag())

        ' A last shift start one shift earlier counts as a shift change, so serials restart.
        App.Configuration.LastStartShiftDateTime = Start.AddHours(-8) ' the shift before
        M = New TagManager(Shifts) With {.ItemNumber = "DR1530MPL"}
        Dim T As IAWCTag = M.GetNextTag()
        ' The new tag takes serial 1 and the current shift, dated on the shift start's day.
        Assert.Equal({1, Num, Start.Date.Ticks}, {CLng(T.SerialNumber), CLng(T.Shift), T.ShiftDate.Ticks})
        Assert.Equal(Start, App.Configuration.LastStartShiftDateTime)
    End Sub

    <Fact>
    Public Sub ShiftChangesAreRaisedAfterAHandlerFailed()
        If Date.Now.TimeOfDay > New TimeSpan(23, 59, 0) Then Thread.Sleep(61000) ' the shifts below stay within one day
        Dim Now As TimeSpan = Date.Now.TimeOfDay, Changes As Integer
        ' Before all three starts the current shift is 3; after 2 seconds shift 1 begins, after 4
        ' seconds shift 2. The second change must still be raised even though the first handler
        ' call threw.
        Dim Shifts As New ShiftManager(Now.Add(TimeSpan.FromSeconds(2)), Now.Add(TimeSpan.FromSeconds(4)), Now.Add(TimeSpan.FromSeconds(30)))
        AddHandler Shifts.OnShiftChange, Sub(m)
                                             ' Interlocked keeps the counter exact while the test
                                             ' thread polls it.
                                             If Interlocked.Increment(Changes) = 1 Then Throw New InvalidOperationException("first handler call fails")
                                         End Sub
        Assert.True(SpinWait.SpinUntil(Function() Changes = 2, 10000))
        Assert.Equal(2, Shifts.CurrentShiftNum)
    End Sub
End Class
