' Stand-in for the plant's host, which can't be had here: the CabineTRACK data service
' (ICabineTRACKData over WCF net.tcp) and the SQL Server database behind it (spoken to over TDS by
' SqlClient), both over one SQLite database that Seed.sql creates (see README).
Imports System.Net

Module Program
    ''' <summary>
    ''' Options: --address IP (127.0.0.1), --wcf-port N (14230), --sql-port N (14330),
    ''' --db FILE (CabineTRACKHost.db next to the program; a new file is seeded from Seed.sql).
    ''' </summary>
    Function Main(ByVal Args() As String) As Integer
        Dim Opt As New Dictionary(Of String, String) From {{"--address", "127.0.0.1"}, {"--wcf-port", "14230"}, {"--sql-port", "14330"},
            {"--db", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CabineTRACKHost.db")}}
        For i As Integer = 0 To Args.Length - 1 Step 2
            If i + 1 >= Args.Length OrElse Not Opt.ContainsKey(Args(i)) Then
                Console.Error.WriteLine("usage: CabineTRACKHost.exe [--address IP] [--wcf-port N] [--sql-port N] [--db FILE]")
                Return 2
            End If
            Opt(Args(i)) = Args(i + 1)
        Next
        HostDb.Open(Opt("--db"), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Seed.sql"))
        Dim Sql As New TdsServer(IPAddress.Parse(Opt("--address")), CInt(Opt("--sql-port")))
        Sql.Start()
        CabineTRACKService.Open(Opt("--address"), CInt(Opt("--wcf-port")))
        Console.WriteLine("CabineTRACK data service on net.tcp://{0}:{1}/CabineTRACKData and /CabineTRACK/CabineTRACKData", Opt("--address"), Opt("--wcf-port"))
        Console.WriteLine("SQL Server (TDS) on {0},{1}; database {2}", Opt("--address"), Opt("--sql-port"), Opt("--db"))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Return 0
    End Function
End Module
