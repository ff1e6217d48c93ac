''' <summary>変換関係: names, ages, values and kanji codes (under a Japanese culture: code page 932).</summary>
Public Class ConversionTests

    Private Shared ReadOnly ESC As String = ChrW(27)

    Private Shared Function Jis(ByVal codes As String) As String
        ' The codes are wrapped in ESC $ B and ESC ( J, which switch into and out of kanji mode as
        ' subMakePName writes it; Jis("") still yields both escapes around an empty component.
        Return ESC & "$B" & codes & ESC & "(J"
    End Function

    <Fact>
    Public Sub Names_MakePNameMakePName2AndSplitName()
        ' 山 3B33, 田 4544, 太 4240, 郎 4F3A; ヤ 2564, マ 255E, ダ 2540, タ 253F, ロ 256D, ウ 2526.
        Assert.Equal("YAMADA^TAROU=" & Jis(";3ED") & "^" & Jis("B@O:") & "=" & Jis("%d%^%@") & "^" & Jis("%?%m%&"),
                     変換関係.subMakePName("ﾔﾏﾀﾞ ﾀﾛｳ", "山田 太郎"))
        ' With one kana word, the roman group has no caret, while the kanji and kana groups keep
        ' an empty, still escaped, second component.
        Assert.Equal("TARO=" & Jis("B@O:") & "^" & Jis("") & "=" & Jis("%?%m") & "^" & Jis(""), 変換関係.subMakePName("ﾀﾛ", "太郎"))
        ' Empty kana and kanji give the fixed text NO NAME.
        Assert.Equal("NO NAME", 変換関係.subMakePName("", ""))
        ' subMakePName2 takes the roman name as given and splits the kanji at a full-width space;
        ' it yields two groups, with no kana group.
        Assert.Equal("YAMADA^TARO=" & Jis(";3ED") & "^" & Jis("B@O:"), 変換関係.subMakePName2("YAMADA TARO", "山田　太郎"))

        Assert.Equal("山田", 変換関係.fncSplitName("山田　太郎", 1))
        ' Only the first space splits: component 2 keeps everything after it, spaces included.
        Assert.Equal("太郎 次", 変換関係.fncSplitName("山田 太郎 次", 2))
        ' With no space, the whole name is component 2.
        Assert.Equal("山田太郎", 変換関係.fncSplitName("山田太郎", 2))
        Assert.Equal("", 変換関係.fncSplitName("山田 太郎", 0))
    End Sub

    <Fact>
    Public Sub Ages_AroundTheBirthdayAndForNoDate()
        Dim thirty As Date = Date.Today.AddYears(-30)
        Assert.Equal(CShort(30), 変換関係.Nenrei(thirty))
        Assert.Equal(CShort(29), 変換関係.Nenrei(thirty.AddDays(1)))
        ' Text that is not a date gives an empty string, while DBNull passes through unchanged.
        Assert.Equal("", 変換関係.Nenrei("not a date"))
        Assert.Equal(DBNull.Value, 変換関係.Nenrei(DBNull.Value))

        ' Nenrei2 counts the age at the second date: one day before the birthday it is still 49.
        Assert.Equal(CShort(49), 変換関係.Nenrei2(#1/2/1970#, #1/1/2020#))
        Assert.Equal(CShort(50), 変換関係.Nenrei2(#1/2/1970#, #1/2/2020#))
        Assert.Equal("", 変換関係.Nenrei2(#1/2/1970#, "not a date"))
        Assert.Equal(DBNull.Value, 変換関係.Nenrei2(DBNull.Value, #1/2/2020#))
    End Sub

    <Fact>
    Public Sub Values_NullsAndHex()
        Assert.Equal("", 変換関係.N2K(DBNull.Value))
        Assert.Equal(5, 変換関係.N2K(5))
        Assert.Equal("昭和", 変換関係.N2昭和(DBNull.Value))
        Assert.Equal("平成", 変換関係.N2昭和("平成"))
        ' N21 falls back to 1.0 for DBNull and otherwise converts the text to a number.
        Assert.Equal(1.0, 変換関係.N21(DBNull.Value))
        Assert.Equal(2.5, 変換関係.N21("2.5"))

        Assert.Equal(26, 変換関係.Hex2Dec("1A"))
        ' 3021 in hex is 3 × 4096 + 2 × 16 + 1 = 12321.
        Assert.Equal(12321, 変換関係.Hex2Dec("3021"))
        Assert.Equal("001A", 変換関係.Dec2Hex(26, 4))
        ' When the value is wider than the width, only the lowest digits are kept: 12345 in hex,
        ' cut to 2, gives 45.
        Assert.Equal("45", 変換関係.Dec2Hex(&H12345, 2))
        Assert.Equal("0", 変換関係.Dec2Hex(0, 1))
    End Sub

    <Fact>
    Public Sub KanjiCodes_ShiftJisAndJis()
        ' 亜 is 889F in Shift_JIS and 3021 in JIS, written one character a byte: "0!".
        Assert.Equal("0!", 変換関係.CvJis("亜"))
        Assert.Equal("亜", 変換関係.CvSJis("0!"))
        ' In Sjis2Jis output a single-byte character is preceded by a NUL, while a kanji is its
        ' two JIS characters; Jis2Sjis turns that form back.
        Assert.Equal(ChrW(0) & "A" & "0!", 変換関係.Sjis2Jis("A亜"))
        Assert.Equal("A亜", 変換関係.Jis2Sjis(ChrW(0) & "A" & "0!"))
        ' 東 (938C) has an odd lead byte and a trail byte below 9F: JIS 456C.
        Assert.Equal("El", 変換関係.CvJis("東"))
        Assert.Equal("東", 変換関係.CvSJis("El"))
        Assert.Equal("El", 変換関係.Sjis2Jis("東"))
        Assert.Equal("東", 変換関係.Jis2Sjis("El"))
        ' Single-byte characters pass through CvJis beside a kanji.
        Assert.Equal("A0!", 変換関係.CvJis("A亜"))
        ' 沺 (9F9F) is in JIS row &H5E: 5E21.
        Assert.Equal("^!", 変換関係.Sjis2Jis("沺"))
        Assert.Equal("沺", 変換関係.Jis2Sjis("^!"))
        ' DBNull gives an empty string.
        Assert.Equal("", 変換関係.CvJis(DBNull.Value))
        Assert.Equal("", 変換関係.Sjis2Jis(DBNull.Value))
        Assert.Equal("", 変換関係.Jis2Sjis(DBNull.Value))
        Assert.Equal("", 変換関係.Sjis2Jis(""))
    End Sub

    <Fact>
    Public Sub Kana2ro_Rules()
        ' The cases cover voiced marks, small ya/yu/yo, small vowels, the small tsu doubling the
        ' next consonant (T before CH), N before M, B or P becoming M, the long-vowel mark
        ' dropped, ヲ as O, and digits and signs passing through.
        Dim cases As String(,) = {
            {"ﾔﾏﾀﾞ ﾀﾛｳ", "YAMADA TAROU"}, {"ﾊﾟﾌﾞｳﾞ", "PABUVU"},
            {"ｷｬｼｭﾁｮ", "KYASHUCHO"}, {"ｼﾞｬﾆｮﾋﾟｭ", "JANYOPYU"},
            {"ﾌｧｳｨﾃｨｼｪ", "FAWITISHE"}, {"ｧ", "A"},
            {"ﾊｯﾄﾘ", "HATTORI"}, {"ｲｯﾁｮｳ", "ITCHOU"}, {"ｱｯ", "A"},
            {"ｹﾝｲﾁ", "KENICHI"}, {"ｼﾝﾍﾟｲ", "SHIMPEI"}, {"ﾎﾝﾏ", "HOMMA"}, {"ﾅﾝﾊﾞ", "NAMBA"},
            {"ｵｰﾀ", "OTA"}, {"ﾜｦﾝ", "WAON"}, {"ﾌｼﾞ 1-2", "FUJI 1-2"}}
        For i As Integer = 0 To cases.GetLength(0) - 1
            ' The kana is on both sides so that a failure names the case that broke.
            Assert.Equal(cases(i, 0) & " " & cases(i, 1), cases(i, 0) & " " & ローマ字変換.kana2ro(cases(i, 0)))
        Next
    End Sub

End Class
