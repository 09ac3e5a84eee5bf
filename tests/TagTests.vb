Imports Xunit
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN
Imports RenleTro.CabineTRACK.CALVENEX

Public Class TagTests
    Shared Sub New()
        CALVENEX128Factory.Register()
        CALVENEX96Factory.Register()
    End Sub

    Private Shared Function Parse(ByVal Hex As String) As EPCEncoding
        Dim Tag As EPCEncoding = Nothing
        Assert.True(EPCEncodingFactory.TryParse(Hex, Tag), Hex)
        Return Tag
    End Function

    Private Shared Function NewTag() As CALVENEX128
        Return New CALVENEX128(FilterValues.Component, ProcessCodes.Double, "HOL-7000", 1, 12, 34, New Date(2026, 12, 15, 6, 0, 0), 3, 65535)
    End Function

    <Fact>
    Public Sub Item128RoundTripsThroughHex()
        Dim Tag As CALVENEX128 = NewTag()
        Dim Back As CALVENEX128 = Assert.IsType(Of CALVENEX128)(Parse(Tag.GetHexStringFull))
        Assert.Equal(Tag, Back)
        Assert.Equal(0, EPCMemory.Compare(Tag, Back))
        Assert.Equal(New Object() {"HOL-7000", ProcessCodes.Double, CByte(1), CByte(12), CByte(34), New Date(2026, 12, 15), CByte(3), UShort.MaxValue},
                     New Object() {Back.ItemNumber, Back.ProcCode, Back.MfrCode, Back.PlantCode, Back.StationId, Back.ShiftDate, Back.Shift, Back.SerialNumber})
        Assert.Equal(Tag.GetTagUriString, Back.GetTagUriString)
        Assert.Equal(9, Tag.GetFullData().Length)
        Assert.Equal(&H4000US, Tag.GetFullData()(0))
    End Sub
End Class
