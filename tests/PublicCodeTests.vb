' The number, date, ID-card and pinyin helpers of 003_part's global code.
Public Class NumberWordingTests
    Inherits HostCulture

    <Fact>
    Public Sub MoneyIsWrittenInCapitalChineseWords()
        ' The whole part 123 becomes 壹佰贰拾叁元 and the two decimals become 肆角伍分.
        Assert.Equal("壹佰贰拾叁元肆角伍分", UserCode.CUMoney("123.45"))
    End Sub

    <Fact>
    Public Sub ZeroWholeAmountsAndCentsTakeTheirOwnForms()
        ' In these cases a zero whole amount gives 零元整, zero cents end in 整, and a single decimal
        ' gives 伍角整. In 0.05, 零 stands in for the empty 角, and 12.30 stops at 叁角 without 整.
        Assert.Equal("零元整", UserCode.CUMoney("0"))
        Assert.Equal("零", UserCode.CUNumber("0"))
        Assert.Equal("壹拾贰元整", UserCode.CUMoney("12.00"))
        Assert.Equal("壹仟贰佰叁拾肆元伍角整", UserCode.CUMoney("1234.5"))
        Assert.Equal("零元零伍分", UserCode.CUMoney("0.05"))
        Assert.Equal("壹拾贰元叁角", UserCode.CUMoney("12.30"))
        Assert.Equal("壹仟贰佰叁拾肆点伍", UserCode.CUNumber("1234.5"))
        ' After 点, each decimal digit is written one by one with no place words; all eleven are
        ' kept here.
        Assert.Equal("零点壹贰叁肆伍陆柒捌玖零壹", UserCode.CUNumber("0.12345678901"))
    End Sub

    <Fact>
    Public Sub TensAndZerosInsideANumberAreWrittenOut()
        Assert.Equal("壹拾伍", UserCode.CUNumber("15"))
        ' An inner zero is written once as 零, and a run of zeros collapses too: 100010 gives
        ' 壹拾万零壹拾.
        Assert.Equal("壹佰零壹", UserCode.CUNumber("101"))
        Assert.Equal("壹拾万零壹拾", UserCode.CUNumber("100010"))
        Assert.Equal("壹亿", UserCode.CUNumber("100000000"))
        ' CCNumber pads 5 to two digits as 零伍. CUNUM and CLNUM read digit by digit without place
        ' words, in capital and lower forms. Text that is not a number gives an empty string.
        Assert.Equal("零伍", UserCode.CCNumber("5"))
        Assert.Equal("", UserCode.CUNumber("abc"))
        Assert.Equal("壹伍", UserCode.CUNUM(15))
        Assert.Equal("一五", UserCode.CLNUM(15))
    End Sub

    <Fact>
    Public Sub DatesAreWrittenWithTheTensFormsOfMonthsAndDays()
        Assert.Equal("贰零贰肆年壹月伍日", UserCode.CUDate(New Date(2024, 1, 5)))
        ' The year is read digit by digit with ○ for zero, while the month and day take their tens
        ' forms: 10 becomes 十 and 20 becomes 二十.
        Assert.Equal("二○一○年十月十日", UserCode.CLDate(New Date(2010, 10, 10)))
        Assert.Equal("二○一九年十一月二十日", UserCode.CLDate(New Date(2019, 11, 20)))
        Assert.Equal("贰零贰叁年壹拾贰月叁拾壹日", UserCode.CCDate(New Date(2023, 12, 31)))
        ' Unlike CUDate, CCDate keeps two places for month and day, so January 5 becomes 零壹月零伍日.
        Assert.Equal("贰零贰肆年零壹月零伍日", UserCode.CCDate(New Date(2024, 1, 5)))
    End Sub

    <Fact>
    Public Sub EnglishWordsCoverThousandsAndCents()
        Assert.Equal("One Thousand Two Hundred And Thirty Four Dollars And Fifty Six Cents", UserCode.EUMoney("1234.56"))
        Assert.Equal("One Dollar", UserCode.EUMoney("1"))
        Assert.Equal("Fifteen", UserCode.EUNumber("15"))
        ' EUNumber gives an empty string for 12.5, while EUMoney splits the dollars from the
        ' cents.
        Assert.Equal("", UserCode.EUNumber("12.5"))
    End Sub

    <Fact>
    Public Sub DigitsFractionsAndBasesAreTakenApart()
        ' Positions count from the units digit of 1234.5678. Position 0 is the 4, and -1 is the
        ' first decimal, 5. Position 4, just past the leading digit, gives ￥, and -6, past the
        ' four decimals, gives 0.
        Assert.Equal("4"c, UserCode.GetDigit("1234.5678", 0))
        Assert.Equal("5"c, UserCode.GetDigit("1234.5678", -1))
        Assert.Equal("￥"c, UserCode.GetDigit("1234.5678", 4))
        Assert.Equal("0"c, UserCode.GetDigit("1234.5678", -6))
        Assert.Equal("3/4", UserCode.Fract(0.75))
        ' 2.5 comes back as the improper fraction 5/2, not as a mixed number.
        Assert.Equal("5/2", UserCode.Fract(2.5))
        Assert.Equal("1010", UserCode.DecToBin(10))
        ' These conversions are checked only as round trips, so their text forms are left open.
        Assert.Equal(255, UserCode.HexToDec(UserCode.DecToHex(255)))
        Assert.Equal(8, UserCode.OctToDec(UserCode.DecToOct(8)))
        Assert.Equal(10, UserCode.BinToDec("1010"))
        Assert.Equal("ａｂ１", UserCode.StrToWide("ab1"))
        Assert.Equal("ab1", UserCode.StrToNarrow("ａｂ１"))
    End Sub

    <Fact>
    Public Sub YearsMonthsAndDaysBetweenDatesInEitherOrder()
        Dim y, m, d As Integer
        ' The later date is passed first. From 2020-01-31 to 2021-03-01 the result is one year,
        ' one month and one day.
        UserCode.DateYMD(New Date(2021, 3, 1), New Date(2020, 1, 31), y, m, d)
        Assert.Equal({1, 1, 1}, {y, m, d})
    End Sub

End Class

Public Class IdCardTests
    Inherits HostCulture

    <Fact>
    Public Sub BirthdayAndSexComeFromAnEighteenDigitNumber()
        ' Characters 7 to 14 hold the birthday 19491231. The seventeenth digit, 2, is even and
        ' reads 女. The closing X is the check character.
        Dim pin As String = "11010519491231002X"
        Assert.True(UserCode.ValidPIN(pin))
        Assert.Equal(New Date(1949, 12, 31), UserCode.ReadBirthDay(pin))
        Assert.Equal("女", UserCode.ReadSex(pin))
    End Sub

    <Fact>
    Public Sub AFifteenDigitNumberIsReadWithTheCenturyBeforeToday()
        ' A fifteen-digit number carries a two-digit year. 49 is read as 1949 and 00 as 2000, and
        ' the final digit 1 reads 男 while 2 reads 女.
        Assert.Equal(New Date(1949, 12, 31), UserCode.ReadBirthDay("110105491231001"))
        Assert.Equal("男", UserCode.ReadSex("110105491231001"))
        Assert.Equal(New Date(2000, 12, 31), UserCode.ReadBirthDay("110105001231002"))
        Assert.Equal("女", UserCode.ReadSex("110105001231002"))
    End Sub

    <Fact>
    Public Sub BadCheckDigitsLengthsAndDatesAreRefused()
        ' Swapping the check character X for 1 fails validation. ValidPIN does not accept this
        ' fifteen-digit number, even though its birthday and sex can be read above. Month 13 gives
        ' an empty sex, and a three-character string gives Date.MinValue.
        Assert.False(UserCode.ValidPIN("110105194912310021"))
        Assert.False(UserCode.ValidPIN("110105491231001"))
        Assert.Equal("", UserCode.ReadSex("11010519491331002X"))
        Assert.Equal(Date.MinValue, UserCode.ReadBirthDay("123"))
    End Sub

End Class

Public Class PinyinTests
    Inherits HostCulture

    <Fact>
    Public Sub ChineseCharactersAreWrittenInPinyinWithoutTones()
        ' 吕 keeps its ü, syllables are separated by a space, and the Latin letters follow 三's
        ' syllable unchanged.
        Assert.Equal("lü sanabc", UserCode.GetPY("吕三abc"))
    End Sub

End Class
