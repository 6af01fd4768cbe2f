''' <summary>
''' Checks raw value conversion, date and time text layouts, and Thai wording of money and
''' quantities against fixed expected results. xUnit builds a new instance for every [Fact], so the
''' constructor's Connect call runs before each test. The tests share no state with each other.
''' </summary>
Public Class ConversionTests
    Public Sub New()
        Connect()
    End Sub

    <Fact>
    Public Sub Values_convert_and_fall_back_to_defaults()
        Assert.Equal(12, CV.Integer("12"))
        ' Text that does not parse, DBNull and Nothing are expected to give the type's default, 0
        ' or empty text, rather than an exception.
        Assert.Equal(0, CV.Integer("x"))
        Assert.Equal(0, CV.Integer(DBNull.Value))
        Assert.Equal("a b", CV.String("  a b "))
        Assert.Equal("", CV.String(Nothing))
        ' A nonzero number, even a negative one, is expected to give bit 1: -3 becomes 1S.
        Assert.Equal(1S, CV.Bit(-3))
        Assert.Equal(0S, CV.Bit("x"))
        Assert.True(CV.Boolean("True"))
        Assert.False(CV.Boolean("1"))
        Assert.Equal(1.5, CV.Double("1.5"))
        ' 40000 is beyond Short's maximum of 32767, and it is expected to fall back to 0 instead
        ' of raising an overflow.
        Assert.Equal(0S, CV.Short(40000))
        Assert.Equal(Today, CV.Date(DBNull.Value))
        Assert.Equal(New Date(2024, 3, 5), CV.Date("2024-03-05"))
    End Sub

    <Fact>
    Public Sub Date_and_time_text_in_English_and_Thai_layouts()
        Dim d As New Date(2024, 3, 5, 7, 8, 9)
        Assert.Equal("2024/03/05", CV.StringDateEN(d))
        Assert.Equal("2024-03-05", CV.StringDateEN(d, "-"))
        Assert.Equal("240305", CV.StringDateEN_YYMMDD(d, ""))
        ' The Thai layout is day/month/year with the Buddhist Era year: 2024 + 543 = 2567.
        Assert.Equal("05/03/2567", CV.StringDateTH(d))
        Assert.Equal("", CV.StringDateEN(Nothing))
        Assert.Equal("07:08:09", CV.StringTime(d, ":"))
        Assert.Equal("0708", CV.StringTimeHHMM(d, ""))
        ' These take date text rather than a Date and move its parts: year-first 2024/03/05
        ' becomes day-first 05/03/2024, and StringYYYYMMDD goes the other way.
        Assert.Equal("05/03/2024", CV.StringDDMMYYYY("2024/03/05"))
        Assert.Equal("05/03/24", CV.StringDDMMYY("2024/03/05", "/"))
        Assert.Equal("2024/03/05", CV.StringYYYYMMDD("05/03/2024"))
        Assert.Equal("240305", CV.StringYYMMDD("2024/03/05"))
        Assert.Equal("2024/03", CV.StringYYYYMM("2024/03/05"))
        ' Text too short to cut comes back unchanged.
        Assert.Equal("2024", CV.StringDDMMYYYY("2024"))
    End Sub

    <Fact>
    Public Sub Money_and_quantity_read_as_Thai_words()
        Assert.Equal("หนึ่งร้อยยี่สิบเอ็ดบาทห้าสิบสตางค์", CV.StringMoney_(121.5))
        Assert.Equal("สิบสองบาทถ้วน", CV.StringMoney_(12))
        Assert.Equal("ห้าบาทหนึ่งสตางค์", CV.StringMoney_(5.01))
        Assert.Equal("สิบสองล้านบาทถ้วน", CV.StringMoney_(12000000))
        Assert.Equal("สิบล้านห้าแสนบาทถ้วน", CV.StringMoney_(10500000))
        Assert.Equal("ยี่สิบเอ็ด", CV.StringQty(21))
        Assert.Equal("หนึ่งพันสองร้อยสิบ", CV.StringQty(1210))
        Assert.Equal("", CV.StringQty(0))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub StringThaiBaht_reads_baht_and_satang()
        Assert.Equal("ศูนย์บาทถ้วน", CV.StringThaiBaht(0))
        Assert.Equal("หนึ่งบาทถ้วน", CV.StringThaiBaht(1))
        Assert.Equal("ยี่สิบเอ็ดบาทห้าสิบสตางค์", CV.StringThaiBaht(21.5))
        Assert.Equal("หนึ่งร้อยหนึ่งบาทถ้วน", CV.StringThaiBaht(101))
        Assert.Equal("สิบเอ็ดล้านบาทถ้วน", CV.StringThaiBaht(11000000))
        Assert.Equal("หนึ่งร้อยล้านหนึ่งบาทถ้วน", CV.StringThaiBaht(100000001))
        ' An amount under one baht is expected to give only the satang part, with no baht word.
        Assert.Equal("ห้าสิบสตางค์", CV.StringThaiBaht(0.5))
        Assert.Equal("หนึ่งล้านสองแสนสามหมื่นสี่พันห้าร้อยหกสิบเจ็ดบาทแปดสิบเก้าสตางค์", CV.StringThaiBaht(1234567.89))
        Assert.Empty(Dialogs.Shown())
    End Sub
End Class
