Imports DongleLicensing
Imports Xunit

' The dongle calls reach the native stand-in libMatrix64.so beside the program, which finds no key.
Public Class DongleLicenseTests

    <Fact>
    Public Sub WithoutDongleNothingIsPresentOrRead()
        Assert.False(DongleLicense.IsDonglePresent())
        Assert.Equal("", DongleLicense.ReadSerialNumber())
        Assert.Equal(0L, DongleLicense.ReadDataValue(1))
    End Sub

    ' Bits count from 1: bit n tests the value 2^(n-1).
    <Theory>
    <InlineData(5L, 3, True)>
    <InlineData(5L, 2, False)>
    <InlineData(2147483648L, 32, True)>
    Public Sub BitsCountFromOne(ByVal value As Long, ByVal bit As Integer, ByVal expected As Boolean)
        Assert.Equal(expected, DongleLicense.IsBitSet(value, bit))
    End Sub

    <Fact>
    Public Sub BitOutsideOneToThirtyTwoIsRejected()
        Assert.Throws(Of IndexOutOfRangeException)(Function() DongleLicense.IsBitSet(1, 33))
    End Sub

    ' The key is the year followed by the day of the year, not zero-padded.
    <Fact>
    Public Sub DateKeyIsYearAndDayOfYear()
        Assert.Equal("202445", DongleLicense.BuildDateKey(New Date(2024, 2, 14)))
    End Sub

    <Theory>
    <InlineData(2001, True)>
    <InlineData(2000, False)>
    Public Sub CodesAbove2000CarryAYear(ByVal code As Integer, ByVal expected As Boolean)
        Assert.Equal(expected, DongleLicense.IsExtendedYear(code))
    End Sub

End Class
