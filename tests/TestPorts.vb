Imports System.Net
Imports System.Net.Sockets

''' <summary>Free loopback ports for the stand-ins that the tests start.</summary>
Module TestPorts
    Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function
End Module
