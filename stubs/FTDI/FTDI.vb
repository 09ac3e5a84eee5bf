' Stand-in for the FTDI USB serial driver library (D2XX). No USB here: the attached devices are
' listed by the environment variable FTDI_DEVICES, and a device's byte stream is carried over TCP
' to 127.0.0.1 on the port that its entry names (see README). Entries are separated by ";", each
' "LocId,DeviceId,SerialNumber,Description[,Port]", numbers decimal or 0x-hex, e.g.
' FTDI_DEVICES="0x1001,0x04036001,BS0001,USB badge receiver,5701;0x1002,0x0403A629,RG0001,RFID reader"
Imports System.Globalization

''' <summary>The driver's types: status codes, line settings and the device list entry.</summary>
Public Class FTDI

    Public Enum StatusCode
        FT_OK = 0
    End Enum

    Public Enum Data_Bits As Byte
        BITS_8 = 8
    End Enum

    Public Enum Parity As Byte
        NONE = 0
    End Enum

    ' Both spellings are called; they are one setting.
    Public Enum Stop_Bits As Byte
        STOP_BITS_1 = 0
        STOP_BIT_1 = 0
    End Enum

    Public Enum Flow_Control As UShort
        XON_XOFF = &H400
    End Enum

    ''' <summary>One attached device. ID is vendor id * 65536 + product id; Port is its TCP port (0: none).</summary>
    Public Class DeviceInfo
        Public LocId As UInteger
        Public ID As UInteger
        Public SerialNumber As String
        Public Description As String
        Friend Port As Integer
    End Class

    ''' <summary>Reads FTDI_DEVICES afresh, so devices can be attached and removed while a program runs.</summary>
    Friend Shared Function ReadDevices() As List(Of DeviceInfo)
        Dim Devices As New List(Of DeviceInfo)
        For Each Entry As String In If(Environment.GetEnvironmentVariable("FTDI_DEVICES"), "").Split(";"c)
            Dim F() As String = Entry.Split(","c)
            If F.Length < 4 Then Continue For
            Devices.Add(New DeviceInfo With {.LocId = CUInt(ParseNumber(F(0))), .ID = CUInt(ParseNumber(F(1))),
                        .SerialNumber = F(2).Trim(), .Description = F(3).Trim(), .Port = If(F.Length > 4, CInt(ParseNumber(F(4))), 0)})
        Next
        Return Devices
    End Function

    Private Shared Function ParseNumber(ByVal Text As String) As Long
        Text = Text.Trim()
        If Text.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then Return Long.Parse(Text.Substring(2), NumberStyles.HexNumber)
        Return Long.Parse(Text)
    End Function
End Class
