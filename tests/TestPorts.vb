Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Recoding_Station
Imports Westwind.Utilities.Configuration

''' <summary>Free loopback ports for the stand-ins that the tests start.</summary>
Module TestPorts
    Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function
End Module

Module TestSettings
    ''' <summary>Points the program's settings at a file of the test's own. The program's first use of its settings writes the
    ''' machine's file when there is none; that one goes again, so a later start still finds none (stubs/start writes it then).</summary>
    Sub OwnSettings(ByVal ConfigFile As String)
        Dim Machine As String = Path.Combine(Globals.GetCommonAppDataPath(), "StationConfig.xml")
        Dim Had As Boolean = File.Exists(Machine)
        DirectCast(App.Configuration.Provider, ConfigurationFileConfigurationProvider(Of StationConfiguration)).ConfigurationFile = ConfigFile
        If Not Had Then File.Delete(Machine)
    End Sub
End Module
