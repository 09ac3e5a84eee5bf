Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports Recoding_Station
Imports Xunit

''' <summary>
''' The program's main form opened as the program opens it, against the host stand-in (its own
''' process, on free ports over a new database) and the simulated reader.
''' </summary>
Public Class AppTests

    <Fact>
    Public Sub MainFormOpensWithTheReaderAndTheHostConnected()
        ' Each run gets its own temp directory for the host's database and the RFID field file, so
        ' no run sees data left by another.
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "apptests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        ' These two ports go to the host as --wcf-port and --sql-port, and then into HostPort and
        ' SQLDataSource below, so the form talks to the host this test started.
        Dim WcfPort As Integer = FreePort(), SqlPort As Integer = FreePort()
        ' The form saves its settings as it closes: the station's own settings file is put back after.
        Dim Settings As String = Path.Combine(Globals.GetCommonAppDataPath(), "StationConfig.xml")
        ' Nothing here means no settings file existed before the test, and the Finally block then
        ' deletes the file the form writes as it closes instead of writing old text back.
        Dim Saved As String = If(File.Exists(Settings), File.ReadAllText(Settings), Nothing)
        ' The host runs as its own process under mono; standard output is redirected so the test
        ' can read from it.
        Dim Host As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" --wcf-port {1} --sql-port {2} --db ""{3}""",
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CabineTRACKHost.exe"), WcfPort, SqlPort, Path.Combine(Dir, "host.db"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            ' ReadLine blocks, so the form is not configured or opened until the host has written
            ' two lines.
            Host.StandardOutput.ReadLine()
            Host.StandardOutput.ReadLine()
            ' Both variables are set before frmMain is created; the field file starts empty, and
            ' the device entry carries RG0001, the same serial put in RG900_SerialNumber below.
            Environment.SetEnvironmentVariable("RFID_FIELD_FILE", Path.Combine(Dir, "field.txt"))
            File.WriteAllText(Path.Combine(Dir, "field.txt"), "")
            Environment.SetEnvironmentVariable("FTDI_DEVICES", "0x1002,0x0403A629,RG0001,RFID reader")
            With App.Configuration
                .HostIPAdrs = "127.0.0.1"
                .HostPort = WcfPort
                ' The data source is written as address, comma, port, and integrated security is
                ' off.
                .SQLDataSource = "127.0.0.1," & SqlPort
                .SQLIntegratedSecurity = False
                .RG900_SerialNumber = "RG0001"
                .BadgeReaderComPort = ""
            End With

            Using Main As New frmMain()
                Main.Show()
                ' The loop pumps the message queue with DoEvents so the form's work on this thread
                ' can run, and stops early once both status labels are LimeGreen; after a 60 s
                ' timeout the asserts below fail on whichever label is still another colour.
                Dim Until As Date = Now.AddSeconds(60)
                While Now < Until AndAlso Not (Main.tsslRG900Status.BackColor = Color.LimeGreen AndAlso Main.tsslHostStatus.BackColor = Color.LimeGreen)
                    Application.DoEvents()
                    Threading.Thread.Sleep(50)
                End While
                Assert.Equal(Color.LimeGreen, Main.tsslRG900Status.BackColor)
                Assert.Equal(Color.LimeGreen, Main.tsslHostStatus.BackColor)
                Assert.True(Main.pnlLogIn.Visible)
                Assert.Equal("v" & GetType(frmMain).Assembly.GetName().Version.ToString(), Main.tsslVersion.Text)
                Main.Close()
            End Using
        Finally
            ' This runs even when an assert fails, so the host process never outlives the test.
            Host.Kill()
            If Saved Is Nothing Then File.Delete(Settings) Else File.WriteAllText(Settings, Saved)
        End Try
    End Sub

End Class
