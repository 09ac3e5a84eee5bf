Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN

''' <summary>
''' HostControl against the host: each Enter sends one observation, "q" ends. Stop the host and the
''' observations are stored locally; start it again and they are forwarded.
''' </summary>
Module Program
    Sub Main(ByVal Args() As String)
        CALVENEX128Factory.Register()
        ' A URI given as the first argument replaces the default host address.
        Dim HostUri As New Uri(If(Args.Length > 0, Args(0), "net.tcp://127.0.0.1:14230/CabineTRACKData"))
        Dim Host As New HostControl(HostUri, Nothing)
        ' The handlers are attached before Start, so events raised once the host connection is
        ' running are not missed.
        AddHandler Host.ConnectionStatusChanged,
            Sub(s, IsConnected, Reply)
                ' Reply may be Nothing; the name then prints as "?".
                Console.WriteLine(If(IsConnected, "Logged on as " & If(Reply Is Nothing, "?", Reply.Name), "Not connected to " & HostUri.ToString()))
            End Sub
        AddHandler Host.TagObservationStored, Sub(s, Count) Console.WriteLine("Host away: stored locally, {0} waiting", Count)
        AddHandler Host.TagObservationSent, Sub(s, Count) Console.WriteLine("Sent to the host, {0} waiting", Count)
        Host.Start()
        Host.SetStationStatus(True, True, False)
        Console.WriteLine("Enter sends an observation, q ends.")
        Dim Serial As Integer = 0
        Do
            Dim Line As String = Console.ReadLine()
            ' ReadLine returns Nothing when input ends, which also ends the loop.
            If Line Is Nothing OrElse Line = "q" Then Exit Do
            Serial += 1
            ' Serial goes up by one per observation, so the tags differ only in their last field;
            ' CUShort throws once Serial passes 65535.
            Dim Tag As EPCEncoding = New CALVENEX128(FilterValues.Component, ProcessCodes.NoMark, "DR1530MPL", 1, 1, 1, Date.Today, 1, CUShort(Serial))
            Host.LogTagObservation(New TagObservation(Date.Now, Tag, "EXAMPLE", 1, 1, TagObservation.ObservationType.Visibility) With {.GroupId = "EX", .Location = "EXAMPLE"})
            Console.WriteLine("Observed {0}", Tag.GetTagUriString())
        Loop
        ' Gives the host connection up to 5000 ms to end before Main returns; the result is not
        ' checked.
        Host.ShutdownWithWait(5000)
    End Sub
End Module
