Imports Fennoren.Web.Help

Public Class HelperTests

    <Fact>
    Public Sub AmountInWordsGroupsIndianStyleWithPaise()
        Assert.Equal("Rupees Zero Only", Helper.AmountInWords("0.00"))
        Assert.Equal("Rupees One Hundred Ninety Five Only", Helper.AmountInWords("195.00"))
        Assert.Equal("Rupees Twelve Lakh Thirty Four Thousand Five Hundred Sixty Seven and Fifty Paise Only", Helper.AmountInWords("1234567.50"))
        Assert.Equal("Rupees One Hundred Twenty Three Crore Forty Five Lakh Six Thousand Seven Only", Helper.AmountInWords("1234506007"))
        Assert.Equal("Rupees Zero and Five Paise Only", Helper.AmountInWords("0.05"))
    End Sub

    <Fact>
    Public Sub PrecisionGivesFormatPatterns()
        Assert.Equal("0", Helper.GetPrecision4FormatFnc(0))
        Assert.Equal("0.00", Helper.GetPrecision4FormatFnc(2))
    End Sub

End Class
