Imports Xunit
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN
Imports RenleTro.CabineTRACK.CALVENEX

Public Class TagTests
    ''' <summary>
    ''' Runs once before TagTests is first used, registering the five factories so that
    ''' EPCEncodingFactory.TryParse can return each tag type tested here.
    ''' </summary>
    Shared Sub New()
        CALVENEX128Factory.Register()
        CALVENEX96Factory.Register()
        CALVENEXPlacardFactory.Register()
        CALVENEXEmployeeFactory.Register()
        CALVENEXBayTagFactory.Register()
    End Sub

    ''' <summary>
    ''' Fails the test, with the hex as its message, when no registered encoding accepts the string,
    ''' so callers can use the result directly.
    ''' </summary>
    Private Shared Function Parse(ByVal Hex As String) As EPCEncoding
        Dim Tag As EPCEncoding = Nothing
        Assert.True(EPCEncodingFactory.TryParse(Hex, Tag), Hex)
        Return Tag
    End Function

    ' As TagManager builds it: filter, process code, item, mfr, plant, station, shift date, shift, serial.
    Private Shared Function NewTag() As CALVENEX128
        ' The serial is UShort.MaxValue, and the 06:00 time on the shift date is expected to be
        ' dropped by the round trip.
        Return New CALVENEX128(FilterValues.Component, ProcessCodes.Double, "HOL-7000", 1, 12, 34, New Date(2026, 12, 15, 6, 0, 0), 3, 65535)
    End Function

    <Fact>
    Public Sub Item128RoundTripsThroughHexAndCopies()
        Dim Tag As CALVENEX128 = NewTag()
        ' Parsing the full hex must give back an equal tag of the same type.
        Dim Back As CALVENEX128 = Assert.IsType(Of CALVENEX128)(Parse(Tag.GetHexStringFull))
        Assert.Equal(Tag, Back)
        ' One array comparison checks every field at once. The expected date is midnight, so only
        ' the day survives.
        Assert.Equal(New Object() {"HOL-7000", ProcessCodes.Double, CByte(1), CByte(12), CByte(34), New Date(2026, 12, 15), CByte(3), UShort.MaxValue},
                     New Object() {Back.ItemNumber, Back.ProcCode, Back.MfrCode, Back.PlantCode, Back.StationId, Back.ShiftDate, Back.Shift, Back.SerialNumber})
        ' The URI lists the fields dot-separated in constructor order, with the process code by
        ' name and the date as yyyyMMdd.
        Assert.Equal("urn:epc:tag:calvenex-128:7.Double.HOL-7000.1.12.34.20261215.3.65535", Back.ToString)
        ' The first two 16-bit words of memory are checked against fixed values for these fields.
        Assert.Equal(New UShort() {&H4000, &H21E2}, Tag.GetFullData().Take(2).ToArray())
        ' Create returns a separate object: setting the copy's serial leaves the original at
        ' 65535, and Create(Nothing) returns Nothing.
        Dim Copy As EPCEncoding = EPCEncodingFactory.Create(Tag)
        Assert.NotSame(Tag, Copy)
        DirectCast(Copy, IAWCTag).SerialNumber = 1
        Assert.Equal(UShort.MaxValue, Tag.SerialNumber)
        Assert.Null(EPCEncodingFactory.Create(Nothing))
    End Sub

    <Fact>
    Public Sub Item96DecodesItsLayoutAndRefusesLongItems()
        Dim Tag As CALVENEX96 = Assert.IsType(Of CALVENEX96)(Parse("202206B5B388108327B1002A"))
        Assert.Equal("urn:epc:tag:calvenex-96:1.Double.AB-12.1.2.3.20261215.1.42", Tag.GetTagUriString)
        ' ItemData joins the item number and the process code. UniqueData formats the remaining
        ' fields and pads the serial to five digits, so 42 becomes 00042.
        Assert.Equal("AB-12 Double", Tag.ItemData)
        Assert.Equal("M1 P2 S3 2026-12-15 #1 00042", Tag.UniqueData)
        Assert.Equal(&H20108327B1002AUL, Tag.UniqueId)
        Dim Copy As New CALVENEX96(Tag)
        ' The 96-bit layout refuses "HOL-7000" and "ab". After each refusal the copy still
        ' compares equal to the original and keeps the same hex.
        Assert.Throws(Of EPCFieldInvalidException)(Sub() Copy.ItemNumber = "HOL-7000")
        Assert.Throws(Of EPCFieldInvalidException)(Sub() Copy.ItemNumber = "ab")
        Assert.Equal(0, EPCMemory.Compare(Tag, Copy))
        Assert.Equal("202206B5B388108327B1002A", Copy.GetHexStringFull)
    End Sub

    <Fact>
    Public Sub RecodeChangesOnlyTheFirstWords()
        Dim Tag As CALVENEX128 = NewTag()
        Dim Recoded As IAWCTag = New CALVENEX128(Tag)
        Recoded.ProcCode = ProcessCodes.FinalRepair
        ' Slash and dot are accepted in a 128-bit item number.
        Recoded.ItemNumber = "W3030/B.12-X"
        Assert.NotEqual(0, EPCMemory.Compare(Recoded, Tag))
        Assert.Equal(Tag.UniqueId, Recoded.UniqueId)
        ' Every word from the seventh on, and UniqueId, stay unchanged, so recoding touches only
        ' the first six 16-bit words.
        Assert.Equal(Tag.GetFullData().Skip(6), CType(Recoded, EPCMemory).GetFullData().Skip(6))
        Assert.Equal("W3030/B.12-X FinalRepair", Recoded.ItemData)
    End Sub

    <Fact>
    Public Sub PlantAndStationOutsideTheirRangesAreRefused()
        ' Plant code and station id accept 1 through 63, and both 0 and 64 are refused.
        Assert.Equal({False, True, True, False}, {CByte(0), CByte(1), CByte(63), CByte(64)}.Select(Function(v) CALVENEX128.IsValidPlantCode(v)))
        Assert.Equal({False, True, True, False}, {CByte(0), CByte(1), CByte(63), CByte(64)}.Select(Function(v) CALVENEX128.IsValidStationId(v)))
        Assert.Throws(Of EPCFieldInvalidException)(Function() New CALVENEX128(0, 0, "A", 1, 0, 1, Today, 1, 1))
        Dim Tag As CALVENEX128 = NewTag()
        ' A refused setter leaves the field at its old value of 34.
        Assert.Throws(Of EPCFieldInvalidException)(Sub() Tag.StationId = 64)
        Assert.Equal(CByte(34), Tag.StationId)
    End Sub

    <Fact>
    Public Sub FieldsWiderThanTheLayoutAreRefused()
        ' Each call pushes one field just past its range: process code 32, manufacturer 16, a date
        ' in 2019, shift 4, and a 13-character item number.
        Assert.Throws(Of EPCFieldInvalidException)(Function() New CALVENEX128(0, CType(32, ProcessCodes), "A", 1, 1, 1, Today, 1, 1))
        Assert.Throws(Of EPCFieldInvalidException)(Function() New CALVENEX128(0, 0, "A", 16, 1, 1, Today, 1, 1))
        Assert.Throws(Of EPCFieldInvalidException)(Function() New CALVENEX128(0, 0, "A", 1, 1, 1, New Date(2019, 12, 31), 1, 1))
        Assert.Throws(Of EPCFieldInvalidException)(Function() New CALVENEX128(0, 0, "A", 1, 1, 1, Today, 4, 1))
        Assert.Throws(Of EPCFieldInvalidException)(Function() New CALVENEX128(0, 0, "ABCDEFGHIJKLM", 1, 1, 1, Today, 1, 1))
    End Sub

    <Fact>
    Public Sub ProcCodeCheckReadsUndefinedCodesAsNoMark()
        Dim Tag As CALVENEX128 = NewTag()
        ' The setter stores the undefined code 9 as it is. ProcCodeCheck reads it as NoMark but
        ' returns a defined code such as SCRAP unchanged.
        Tag.ProcCode = CType(9, ProcessCodes)
        Assert.Equal(CType(9, ProcessCodes), Tag.ProcCode)
        Assert.Equal(ProcessCodes.NoMark, Tag.ProcCodeCheck)
        Tag.ProcCode = ProcessCodes.SCRAP
        Assert.Equal(ProcessCodes.SCRAP, Tag.ProcCodeCheck)
    End Sub

    <Fact>
    Public Sub OtherTagKindsRoundTripThroughHex()
        Assert.Equal("A12345", Assert.IsType(Of CALVENEXPlacard)(Parse("22000ABDC078000000000000")).ColorCode)
        Dim Employee As CALVENEXEmployee = Assert.IsType(Of CALVENEXEmployee)(Parse("2300AD14BA0FC80000000000"))
        ' The badge id keeps its leading zeros, and the parsed tag equals one built from the same
        ' string.
        Assert.Equal("0012345", Employee.BadgeId)
        Assert.Equal(New CALVENEXEmployee("0012345"), Employee)
        Dim Bay As New CALVENEXBayTag("A1", "B", 12, 3, 4567, 8)
        Dim Back As CALVENEXBayTag = Assert.IsType(Of CALVENEXBayTag)(Parse(Bay.GetHexStringFull))
        Assert.Equal("urn:epc:tag:calvenex-bay:A1.B.12.3.4567.8", Back.GetTagUriString)
        Assert.Equal(8US, Back.SectionId)
    End Sub

    <Fact>
    Public Sub TryParseRefusesWhatNoRegisteredEncodingHolds()
        ' Tag starts non-null, so the loop shows that TryParse sets its ByRef output to Nothing on
        ' every refusal. The inputs include Nothing, an empty string, one digit short, extra
        ' non-zero digits, a non-hex character, and strings that no registered encoding accepts.
        Dim Tag As EPCEncoding = NewTag()
        For Each Hex As String In {Nothing, "", "3000123456789ABCDEF01234", "202206B5B388108327B1002", "202206B5B388108327B1002A0001",
                                   "20220XB5B388108327B1002A", "2022FA00B388108327B1002A", "210000000000000000000000"}
            Assert.False(EPCEncodingFactory.TryParse(Hex, Tag), Hex)
            Assert.Null(Tag)
        Next
        ' Surrounding spaces, lowercase digits and trailing zero digits are accepted, unlike the
        ' non-zero suffix refused above.
        Assert.IsType(Of CALVENEX96)(Parse(" 202206b5b388108327b1002a00000000 "))
    End Sub

    <Fact>
    Public Sub CompareOrdersNothingFirstThenByBits()
        Dim Low As EPCEncoding = Parse("202206B5B388108327B1002A")
        Dim High As EPCEncoding = NewTag()
        ' Nothing sorts before any tag, and two Nothings compare equal. Low against High is
        ' checked by sign only, since the magnitude is not fixed.
        Assert.Equal({-1, 1, -1, 0}, {EPCMemory.Compare(Nothing, Low), EPCMemory.Compare(Low, Nothing), Math.Sign(EPCMemory.Compare(Low, High)), EPCMemory.Compare(Nothing, Nothing)})
    End Sub
End Class
