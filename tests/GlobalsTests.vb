Imports Chat1

Public Class GlobalsTests

    <Theory>
    <InlineData("w1aw", True)>
    <InlineData("W1AW-15", True)>
    <InlineData("W1AW-16", False)>
    <InlineData("W1AW-T", True)>
    <InlineData("W1AW-TX", False)>
    <InlineData("W1", False)>
    <InlineData("W1-5", False)>
    <InlineData("W1A/W", False)>
    Public Sub CallsignSyntax(strCallsign As String, blnValid As Boolean)
        Assert.Equal(blnValid, CheckValidCallsignSyntax(strCallsign))
    End Sub

    <Theory>
    <InlineData("FN31", True)>
    <InlineData("fn31pr", True)>
    <InlineData("FN31PZ", False)>
    <InlineData("SN31", False)>
    <InlineData("FN31P", False)>
    Public Sub GridSquares(strGridSquare As String, blnValid As Boolean)
        Assert.Equal(blnValid, IsValidGridSquare(strGridSquare))
    End Sub

    <Fact>
    Public Sub KHzAndHzConvertBothWays()
        Assert.Equal(14070500, KHzToHz("14070.5"))
        ' A comma is read as the decimal separator the same way a dot is, and a whole number is
        ' taken as kHz.
        Assert.Equal(7102000, KHzToHz("7102,0"))
        Assert.Equal(7000, KHzToHz("7"))
        Assert.Equal("14070.500", HzToKHz(14070500))
        Assert.Equal("0.000", HzToKHz(50))
    End Sub

    <Fact>
    Public Sub RFC822DatesWithNamedAndNumericZonesComeOutInUTC()
        ' Numeric offsets are subtracted to give UTC, EST is treated as -0500, and the weekday may
        ' be left out, as the GMT case below shows.
        Assert.Equal(#12/15/2026 3:00:00 PM#, RFC822DateToDate("Tue, 15 Dec 2026 10:00:00 -0500"))
        Assert.Equal(#12/15/2026 8:00:00 AM#, RFC822DateToDate("Tue, 15 Dec 2026 10:00:00 +0200"))
        Assert.Equal(#12/15/2026 3:00:00 PM#, RFC822DateToDate("Tue, 15 Dec 2026 10:00:00 EST"))
        Assert.Equal(#12/15/2026 10:00:00 AM#, RFC822DateToDate("15 Dec 2026 10:00:00 GMT"))
        ' The output is always written in UTC with a "-0000" zone.
        Assert.Equal("Tue, 15 Dec 2026 10:00:00 -0000", DateToRFC822Date(#12/15/2026 10:00:00 AM#))
    End Sub

    <Fact>
    Public Sub CRC16ChecksWhatItGenerated()
        Dim bytFrame() As Byte = {0, 3, 65, 66, 67, 0, 0}

        GenCRC16(bytFrame, 0, 4)
        Assert.True(CheckCRC16(bytFrame))
        ' Flipping one bit (the value 4) in one payload byte is enough to make the check fail.
        bytFrame(3) = bytFrame(3) Xor CByte(4)
        Assert.False(CheckCRC16(bytFrame))
    End Sub

    <Fact>
    Public Sub StripTypeFromDataSplitsTheTypeByte()
        Dim enmType As DataType

        ' The first byte is removed from the result and returned through the ByRef argument as the
        ' type.
        Assert.Equal(New Byte() {72, 105}, StripTypeFromData({DataType.SentARQ, 72, 105}, enmType))
        Assert.Equal(DataType.SentARQ, enmType)
    End Sub
End Class
