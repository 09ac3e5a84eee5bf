Imports System.Runtime.Serialization

''' <summary>
''' Status snapshot sent by SetStationStatus_v2. The Order values fix the serialized element
''' sequence, which both ends must agree on.
''' </summary>
<DataContract()> _
Public Class ClientStatus
    
    <DataMember(Order:=0)> Public UpTime As TimeSpan 'Local client code increments this value once per second since program start.
    <DataMember(Order:=1)> Public IsEnabled As Boolean 'Rules read enable/disable flag.
    <DataMember(Order:=2)> Public IsRunning As Boolean 'Control cycle active flag.
    <DataMember(Order:=3)> Public ReaderOnLine As Boolean 'Set to true if Reader is online
    <DataMember(Order:=4)> Public SoftwareVersion As String 'RFID Reader Software Version
    <DataMember(Order:=5)> Public FirmwareVersion As String 'RFID Reader Software Firmware Version

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Leaves FirmwareVersion as Nothing for callers that only know the software version.
    ''' </summary>
    Public Sub New(ByVal UpTime As TimeSpan, ByVal IsEnabled As Boolean, ByVal IsRunning As Boolean, ByVal ReaderOnline As Boolean, ByVal SoftwareVer As String)
        Me.UpTime = UpTime
        Me.IsEnabled = IsEnabled
        Me.IsRunning = IsRunning
        Me.ReaderOnLine = ReaderOnline
        Me.SoftwareVersion = SoftwareVer
        Me.FirmwareVersion = Nothing
    End Sub

    ''' <summary>
    ''' Chains to the five-argument form, then replaces the Nothing firmware value.
    ''' </summary>
    Public Sub New(ByVal UpTime As TimeSpan, ByVal IsEnabled As Boolean, ByVal IsRunning As Boolean, ByVal ReaderOnline As Boolean, ByVal SoftwareVer As String, ByVal FirmwareVer As String)
        Me.New(UpTime, IsEnabled, IsRunning, ReaderOnline, SoftwareVer)
        Me.FirmwareVersion = FirmwareVer
    End Sub

End Class
