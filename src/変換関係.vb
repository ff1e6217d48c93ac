''' <summary>
''' Converts Japanese names, ages and character codes. subMakePName and subMakePName2 split a name
''' into parts, join the parts with "^" and the name groups with "=", and wrap each kanji part in
''' ISO-2022-JP escape sequences around the two-byte JIS text from CvJis. CvJis and CvSJis map
''' between Shift JIS and JIS codes by arithmetic on the high and low bytes, passing through hex
''' text built by the Hex2Dec/Dec2Hex helper pairs. Sjis2Jis and Jis2Sjis do the same mapping
''' directly on byte values. Nenrei and Nenrei2 count whole years between dates, and N2K, N2昭和 and
''' N21 swap DBNull for a default. Every member is Shared, and the ESC constant is the only state
''' they share.
''' </summary>
Public Class 変換関係

    ''' <summary>
    ''' Prefix for the "$B" (enter JIS X 0208) and "(J" (return to JIS X 0201 Roman) escape
    ''' sequences placed around each JIS-coded name part.
    ''' </summary>
    Private Const ESC As String = Chr(27)

    '============================================================================
    ' 関数名      : subMakePName
    ' 機能        : 漢字氏名を漢字(ふりがな)=かな(ローマ字)の形に変換
    ' 戻り値      : 変換された漢字氏名
    ' 機能説明    : 
    ' 備考        : 
    '============================================================================
    Public Shared Function subMakePName(ByRef txtKanNm As String, ByRef txtKanNmK As String) As String
        Dim txtkanji As String
        Dim txtful As String
        Dim txtrmz As String
        Dim txtrom As String
        Dim kanjiFamilyname As String
        Dim kanjiGivename As String
        Dim fullFamilyname As String
        Dim fullGivename As String

        ' fncSplitName takes its string ByRef and narrows it in place, so after these calls the
        ' caller's txtKanNm and txtKanNmK hold their narrow-width forms. The parts are widened
        ' again here so that CvJis receives full-width characters.
        kanjiFamilyname = StrConv(Trim(fncSplitName(txtKanNm, 1)), VbStrConv.Wide)
        kanjiGivename = StrConv(Trim(fncSplitName(txtKanNm, 2)), VbStrConv.Wide)
        fullFamilyname = StrConv(Trim(fncSplitName(txtKanNmK, 1)), VbStrConv.Wide)
        fullGivename = StrConv(Trim(fncSplitName(txtKanNmK, 2)), VbStrConv.Wide)

        '半角かな氏名
        txtrmz = StrConv(StrConv(Trim(txtKanNm), VbStrConv.Katakana), VbStrConv.Narrow)

        'ローマ字氏名
        txtrom = Replace(ローマ字変換.kana2ro(txtrmz), " ", "^")

        ' Without a space, fncSplitName returns the whole name for both parts: "山田太郎" gives the
        ' same family and given part. Clearing the given part keeps the name from being written
        ' twice.
        If kanjiFamilyname = kanjiGivename Then
            kanjiGivename = ""
        End If

        If fullFamilyname = fullGivename Then
            fullGivename = ""
        End If

        'ローマ字
        subMakePName = txtrom

        'カナ
        txtful = ESC & "$B" & CvJis(fullFamilyname) & _
          ESC & "(J" & "^" & ESC & "$B" & CvJis(fullGivename) & ESC & "(J"

        ' An empty kana input would still yield the escape sequences and "^". Blanking the group
        ' leaves an empty field between the "=" separators.
        If txtKanNmK = "" Then
            txtful = ""
        End If

        '漢字
        txtkanji = ESC & "$B" & CvJis(kanjiFamilyname) & _
          ESC & "(J" & "^" & ESC & "$B" & CvJis(kanjiGivename) & ESC & "(J"

        If txtKanNm = "" Then
            txtkanji = ""
        End If

        ' The result has the form romaji=kana-JIS=kanji-JIS. With an empty kana input it becomes
        ' romaji, then "==", then the kanji group.
        subMakePName = subMakePName & "=" & txtful & "=" & txtkanji

        ' This check runs after the string is built, so it replaces the whole result when both
        ' inputs are empty.
        If txtKanNmK = "" And txtKanNm = "" Then
            subMakePName = "NO NAME"
        End If

    End Function

    '============================================================================
    ' 関数名      : subMakePName2
    ' 機能        : e-セレスタItemにおける漢字氏名をDICOMゲートウェイ型にする
    ' 戻り値      : 入力氏名の形式(txtkana(3バイト)ローマ字、txtkanji(3バイト)漢字)
    '               を漢字(ふりがな)=ローマ字(かな)形式に変換する
    ' 機能説明    : 
    ' 備考        : 
    '============================================================================
    Public Shared Function subMakePName2(ByRef txtKanNm As String, ByRef txtKanNmK As String) As String
        'txtkanji ローマ字
        'txtkana 半角カナ
        'txtfullkanji 全角漢字
        Dim txtkanji As String
        Dim kanji As String
        Dim Names() As String
        Dim Name1 As String

        '半角カナ氏名
        Dim txtkana As String = ""

        '全角漢字氏名
        Dim txtfullkanji() As String
        '3バイト漢字氏名
        Dim txtjiskanji As String

        '英字半角にする
        kanji = StrConv(txtKanNm, VbStrConv.Narrow)

        '氏名を「 」でわける　ローマ字
        Names = kanji.Split(" ")

        txtkanji = ""

        '英字配列からローマ字へ変換&^をはさむ
        For Each Name1 In Names
            ' Each space-separated piece of the narrowed name is followed by "^". "A B" builds
            ' "A^B^" before the trailing "^" is cut off.
            txtkanji = txtkanji & Name1 & "^"
            txtkana = txtkana & ローマ字変換.kana2ro(StrConv(StrConv(Trim(Name1), VbStrConv.Katakana), VbStrConv.Narrow)) & "^"
        Next

        ' Split always returns at least one element, so each accumulator ends in at least one "^"
        ' and the Substring length is never negative. An empty name gives "".
        txtkanji = txtkanji.Substring(0, txtkanji.Length - 1)
        txtkana = txtkana.Substring(0, txtkana.Length - 1)

        '全角にする
        kanji = StrConv(txtKanNmK, VbStrConv.Wide)
        '「　」で分ける
        txtfullkanji = kanji.Split("　")

        '3バイト漢字に変換する
        txtjiskanji = ""
        ' The input is widened before the split, so half-width spaces also separate parts here.
        ' Each part gets its own "$B"…"(J" pair, and the parts are joined by "^".
        For Each Name1 In txtfullkanji
            txtjiskanji = txtjiskanji & ESC & "$B" & CvJis(Name1) & ESC & "(J" & "^"
        Next
        ' Removes the "^" left after the last part, as the romaji part does above.
        txtjiskanji = txtjiskanji.Substring(0, txtjiskanji.Length - 1)

        '形式にする
        '漢字、かな、ローマ字
        subMakePName2 = txtkanji & "=" & txtjiskanji

    End Function

    '============================================================================
    ' 関数名      : fncSplitName
    ' 機能        : スペースの様に区切って、氏、名を分ける
    ' 戻り値      : 
    ' 機能説明    : 
    ' 備考        :例、fncSplitName("山田 太郎", 1) ・・・ "山田"を返す
    '               例、fncSplitName("山田 太郎", 2) ・・・ "太郎"を返す
    '               例、fncSplitName("山田太郎", 1)  ・・・ "山田太郎"を返す
    '               例、fncSplitName("山田太郎", 2)  ・・・ "山田太郎"を返す
    '               例、fncSplitName("山  田太郎", 0)  ・・・ ""を返す
    '============================================================================
    Public Shared Function fncSplitName(ByRef cnvStr As String, ByRef recFlg As Integer) As String
        Dim pLen1 As Integer
        Dim pLen2 As Integer

        ' cnvStr is ByRef, so the caller's variable is narrowed too. A full-width space becomes a
        ' half-width one, so either kind of space splits the name.
        cnvStr = StrConv(cnvStr, VbStrConv.Narrow)
        Dim pSpace As Integer = InStr(cnvStr, " ")

        fncSplitName = ""
        ' With no space, both recFlg values get the whole string, matching the examples in the
        ' header.
        If (pSpace = 0) Then
            '見つからなかった場合は全体を一部に入れる
            fncSplitName = cnvStr
            Exit Function
        End If

        ' Only the first space counts. For "山田 太郎", pSpace is 3, pLen1 is 2, and pLen2 is 5 - 3 =
        ' 2. For "a b c" with recFlg 2, the result is "b c".
        pLen1 = pSpace - 1
        pLen2 = Len(cnvStr) - (pLen1 + 1)
        ' Any recFlg other than 1 or 2 keeps the "" set above.
        Select Case recFlg
            Case 1
                fncSplitName = Mid(cnvStr, 1, pLen1)
            Case 2
                fncSplitName = Mid(cnvStr, pSpace + 1, pLen2)
        End Select
    End Function
    '----------------------------------------------------------------------------
    '   機能        :   Nenreiを求める
    '   引数        :   
    '       vr  :   Nenreiを求める生年月日 (in)
    '   戻り値      :   Nenrei(生年月日が DBNull なら DBNull を返す)
    '   機能説明    :   
    '   備考        :   
    '----------------------------------------------------------------------------
    Public Shared Function Nenrei(ByRef vr As Object) As Object
        Dim d1 As Date
        Dim y As Short          ' 生年月日の年
        Dim kd As Short         ' 生年月日(月日)
        Dim ny As Short         ' 現在の年
        Dim nd As Short         ' 現在の年月日
        Dim rnen As Short

        ' Any runtime error, such as vr not converting to Date, jumps to Nenrei_Err. The function
        ' then returns "" instead of a number.
        On Error GoTo Nenrei_Err

        If IsDBNull(vr) = True Then
            Nenrei = DBNull.Value
            Exit Function
        End If

        '生年月日から、Nenreiを求める
        d1 = vr
        y = Year(d1)
        ' Month * 100 + day gives a key that orders dates within a year. December 25 becomes 1225,
        ' which sorts after 1224, so the month always outweighs the day.
        kd = Month(d1) * 100 + Microsoft.VisualBasic.Day(d1)

        '現在の日付を求める
        d1 = Now
        ny = Year(d1)
        nd = Month(d1) * 100 + Microsoft.VisualBasic.Day(d1)

        '今年のNenrei 
        '   生年月日が空白おか、コンバートできない場合、エラーとする
        rnen = ny - y

        '現在の年月日が生年月日の前なら、Nenreiは-1する
        If nd < kd Then
            ' The birthday is later in the year than today, so this year's birthday has not come
            ' yet. For example, a year difference of 30 with kd 1225 and nd 1224 gives 29.
            rnen = rnen - 1
        End If

        Nenrei = rnen
        Exit Function

Nenrei_Err:
        ' On error the caller gets an empty string, not DBNull or a number, so it must check the
        ' type of the result.
        Nenrei = ""
        Exit Function

    End Function
    '----------------------------------------------------------------------------
    '   機能        :   Nenreiを求める
    '   引数        :   
    '       vr  :   Nenreiを求める生年月日 (in)
    '   戻り値      :   Nenrei(生年月日が DBNull なら DBNull を返す)
    '   機能説明    :   
    '   備考        :   
    '----------------------------------------------------------------------------
    Public Shared Function Nenrei2(ByRef vs As Object, ByRef ve As Object) As Object
        Dim d1 As Date
        Dim ys As Short          ' 生年月日の年
        Dim kds As Short         ' 生年月日(月日)
        Dim ny As Short         ' 現在の年
        Dim nd As Short         ' 現在の年月日
        Dim rnen As Short

        ' Works like Nenrei, but counts whole years from vs to ve instead of to the current time.
        On Error GoTo Nenrei_Err

        If IsDBNull(vs) = True Then
            Nenrei2 = DBNull.Value
            Exit Function
        End If

        ' Either date being DBNull gives DBNull, and the end date is only read after both checks
        ' pass.
        If IsDBNull(ve) = True Then
            Nenrei2 = DBNull.Value
            Exit Function
        End If

        '生年月日から、Nenreiを求める
        d1 = vs
        ys = Year(d1)
        kds = Month(d1) * 100 + Microsoft.VisualBasic.Day(d1)

        'Endの日付を求める
        d1 = ve
        ny = Year(d1)
        nd = Month(d1) * 100 + Microsoft.VisualBasic.Day(d1)

        '今年のNenrei 
        '   生年月日が空白おか、コンバートできない場合、エラーとする
        rnen = ny - ys

        '現在の年月日が生年月日の前なら、Nenreiは-1する
        If nd < kds Then
            ' The end date falls before the anniversary in its year, so the final year is not
            ' counted. A start key of 520 with an end key of 519 subtracts one.
            rnen = rnen - 1
        End If

        Nenrei2 = rnen
        Exit Function

Nenrei_Err:
        Nenrei2 = ""
        Exit Function

    End Function

    '----------------------------------------------------------------------------
    '   機能        :   Nullから 変数への変換(K)
    '   引数        :   
    '       Mvl     :   変換する変数
    '   戻り値      :   変換された変数
    '   機能説明    :   Nullの場合は ""(ゼロレングス文字)にする
    '   備考        :   
    '----------------------------------------------------------------------------
    Public Shared Function N2K(ByRef Mvl) As Object
        ' IIf evaluates both branches, but only DBNull is replaced. Nothing and any other value
        ' are returned unchanged.
        N2K = IIf(IsDBNull(Mvl), "", Mvl)
    End Function
    ''' <summary>
    ''' Same pattern as N2K, but DBNull becomes the literal "昭和".
    ''' </summary>
    Public Shared Function N2昭和(ByRef Mvl) As Object
        N2昭和 = IIf(IsDBNull(Mvl), "昭和", Mvl)
    End Function
    '----------------------------------------------------------------------------
    '   機能        :   Nullから 変数への変換(K)
    '   引数        :   
    '       Mvl     :   変換する変数(double)
    '   戻り値      :   変換された変数
    '   機能説明    :   Nullの場合は 1にする
    '   備考        :   
    '----------------------------------------------------------------------------
    Public Shared Function N21(ByRef Mvl) As Double
        ' The return type is Double, so a non-null value is converted on return. A non-numeric
        ' string raises an InvalidCastException.
        N21 = IIf(IsDBNull(Mvl), 1, Mvl)
    End Function
    '----------------------------------------------------------------------------
    '   機能        :   16進数から10進数へ変換
    '   引数        :   
    '       Iin :   変換する16進文字列
    '   戻り値      :   変換された10進数
    '   機能説明    :   入力の文字列の長さは2以上あること
    '   備考        :   
    '----------------------------------------------------------------------------
    Public Shared Function Hex2Dec(ByRef Iin As Object) As Integer

        Dim i As Integer
        Dim Chr_Dec As Integer
        Dim ds As Integer
        Dim sum As Integer

        sum = 0
        ' Each position is weighted by 16^(i-1), counting from the right. For "1A", i=1 reads A →
        ' 10 and i=2 reads 1 → 16, giving 26. Val returns 0 for a non-hex character.
        ds = VBStrings.lenB(Iin)
        For i = 1 To ds
            Chr_Dec = Val("&h" & VBStrings.MidB(Iin, ds - i + 1, 1)) * (16 ^ (i - 1))
            sum = sum + Chr_Dec
        Next

        Hex2Dec = sum

    End Function
    '----------------------------------------------------------------------------
    '   機能        :   10進数から16進数へ変換
    '   引数        :   
    '       Iin int 16進数へ変換する10進数
    '       Sl  int 変換後の桁数
    '   戻り値      :   変換された16進数
    '   機能説明    :   
    '   備考        :   
    '----------------------------------------------------------------------------
    Public Shared Function Dec2Hex(ByRef Iin As Integer, ByRef Sl As Short) As String
        Dim bc As String = ""
        Dim Digit As Integer
        Dim Moji2 As Integer
        Dim saigo As Short

        saigo = 0
        bc = ""
        Moji2 = Iin
        Digit = 16
        ' The loop takes the low hex digit, prepends it, subtracts it, and shifts right until
        ' nothing is left. For 26: the digit is 10, giving "A", and 16/16 = 1. The next digit is
        ' 1, giving "1A", and 0 ends the loop. An input of 0 yields "0".
        Do While saigo = 0
            Digit = Moji2 Mod 16
            If Len(bc) > 0 Then
                bc = Trim(Hex(Digit)) & bc
            Else
                bc = Trim(Hex(Digit))
            End If
            Moji2 = Moji2 - Digit
            If Moji2 <= 0 Then
                saigo = 1
            Else
                ' Moji2 is a multiple of 16 after the subtraction, so the floating-point division
                ' is exact before it is stored back into the Integer.
                Moji2 = Moji2 / 16
            End If

        Loop
        ' Left-pads with zeros and keeps only the rightmost Sl characters. Dec2Hex(26, 4) gives
        ' "001A", while Dec2Hex(300, 2) truncates "12C" to "2C".
        bc = Microsoft.VisualBasic.Right(New String("0", Sl) & Trim(bc), Sl)
        Dec2Hex = bc
    End Function
    '----------------------------------------------------------------------------
    '   機能        :   漢字コードをシフトJISに変換(K)
    '   引数        :   
    '       Iin :   変換する漢字コード文字列を格納した変数
    '   戻り値      :   変換されたシフトJISの文字列
    '   機能説明    :   漢字コードをシフトJISに変換
    '   備考        :   
    '----------------------------------------------------------------------------
    Public Shared Function CvSJis(ByRef Iin) As Object
        Dim i As Integer
        Dim CvStr As String
        Dim CrKanji As String
        Dim CrDH As String
        Dim cl As Integer, ch As Integer, cs As Integer
        Dim cs2 As Integer, csk As Short
        Dim a1 As Short, a2 As Short

        If IsDBNull(Iin) Then
            CvSJis = ""
            Exit Function
        End If

        'JIS to SJIS
        CrKanji = ""
        cl = Len(Iin)
        i = 1
        Do While i <= cl
            CvStr = Mid(Iin, i, 1)
            a1 = Asc(CvStr)
            ' Two adjacent characters whose codes are both 0 to 255 merge into one 16-bit value a1
            ' * 256 + a2. A lone or last character stays single, and i advances past both
            ' characters of a pair.
            If a1 >= 0 And a1 <= 255 And (i + 1) <= cl Then
                CvStr = Mid(Iin, i + 1, 1)
                a2 = Asc(CvStr)
                If a2 >= 0 And a2 <= 255 Then
                    i = i + 1
                    csk = a1 * 256 + a2
                Else
                    csk = a1
                End If
            Else
                csk = a1
            End If

            i = i + 1
            ' Any single-byte result passes through unchanged. Only a merged pair above 255 goes
            ' through the arithmetic below.
            If csk >= 0 And csk <= 255 Then
                CvStr = Chr(csk)
            Else
                ' Worked example: a pair 0x24, 0x22 gives 9250. Subtracting 8481 gives 769, which
                ' is "0301", so cs=3 and ch=1. Because cs is odd, ch becomes 1 + 158 = 159, then
                ' 160 since it is at least 127. cs becomes Int(3/2) + 129 = 130, which gives
                ' "82A0".
                CrDH = Right("0000" & Trim(Hex(csk)), 4)
                cs2 = Hex2Dec(CrDH)
                CrDH = Dec2Hex(cs2 - 8481, 4)
                cs = Hex2Dec(Mid(CrDH, 1, 2))
                ch = Hex2Dec(Mid(CrDH, 3, 2))
                If (cs Mod 2) = 0 Then
                    ch = ch + 64
                Else
                    ch = ch + 158
                End If
                If ch >= 127 Then
                    ch = ch + 1
                End If
                ' The lead-byte value skips a block of 64 once it reaches 160, mirroring the cs ≤
                ' 159 test in CvJis.
                cs = Int(cs / 2) + 129
                If cs >= 160 Then
                    cs = cs + 64
                End If
                CrDH = Dec2Hex(cs, 2) & Dec2Hex(ch, 2)
                ' The four hex digits form one value passed to Chr, so each converted pair becomes
                ' one character.
                CvStr = Chr(Val("&h" & CrDH))
            End If
            If Len(CrKanji) > 0 Then
                CrKanji = CrKanji & CvStr
            Else
                CrKanji = CvStr
            End If
        Loop
        CvSJis = CrKanji
    End Function
    '----------------------------------------------------------------------------
    '   機能        :   漢字コードをJISに変換
    '   引数        :   
    '       Iin :   変換する漢字コード文字列を格納した変数
    '   戻り値      :   変換されたJISの文字列
    '   機能説明    :   漢字コードをJISに変換
    '   備考        :   
    '----------------------------------------------------------------------------
    Public Shared Function CvJis(ByRef Iin) As Object
        Dim i As Integer
        Dim CvStr As String
        Dim CrKanji As String
        Dim CrDH As String
        Dim cl As Integer
        Dim ch As Integer, cs As Integer
        Dim ckk As Integer
        Dim ctt As Short

        If IsDBNull(Iin) Then
            CvJis = ""
            Exit Function
        End If

        'SJIS to JIS
        CrKanji = ""
        cl = Len(Iin)
        i = 1
        Do While i <= cl
            ctt = Asc(Mid(Iin, i, 1))
            i = i + 1
            ' &HFA5CS and &H8145S are Short literals, so &HFA5CS is negative. Any negative code at
            ' or above it is replaced by &H8145 before conversion.
            If ctt < 0 And ctt >= &HFA5CS Then ctt = &H8145S
            If ctt >= 0 And ctt <= 255 Then
                CvStr = Chr(ctt)
            Else
                ' Worked example, the reverse of the one in CvSJis: ctt &H82A0 gives "82A0", so
                ' cs=130 and ch=160. Since cs ≤ 159, cs becomes 17, then 35. Because ch ≥ 159, ch
                ' becomes 34 and cs becomes 36. ckk is then 36 * 256 + 34, which is "2422".
                CrDH = Right("0000" & Trim(Hex(ctt)), 4)
                cs = Hex2Dec1(Mid(CrDH, 1, 2))
                ch = Hex2Dec1(Mid(CrDH, 3, 2))
                If cs <= 159 Then
                    cs = cs - 113
                Else
                    cs = cs - 177
                End If
                cs = cs * 2 + 1
                If ch >= 159 Then
                    ch = ch - 126
                    cs = cs + 1
                ElseIf ch > 127 Then
                    ch = ch - 32
                Else
                    ch = ch - 31
                End If
                ckk = cs * 256 + ch
                CrDH = Dec2Hex1(ckk, 4)
                ' Each double-byte character comes out as two single-byte characters. subMakePName
                ' relies on this when it brackets the output with "$B" and "(J".
                CvStr = Chr(Val("&h" & Mid(CrDH, 1, 2))) & Chr(Val("&h" & Mid(CrDH, 3, 2)))
            End If
            If Len(CrKanji) > 0 Then
                CrKanji = CrKanji & CvStr
            Else
                CrKanji = CvStr
            End If
        Loop

        CvJis = CrKanji
    End Function
    '----------------------------------------------------------------------------
    '   機能        :   SJIS-JIS変換
    '   引数        :   w1 変換する文字列
    '   戻り値      :   変換された文字列
    '   機能説明    :   SJIS-JIS 変換を行う
    '   備考        :   
    '----------------------------------------------------------------------------
    Public Shared Function Sjis2Jis(ByVal w1)
        '---------------------------------------------
        ' SJIS-JIS 変換
        '---------------------------------------------
        Dim h As String
        Dim x As Integer
        Dim jc As Integer
        Dim j As Short
        Dim k As Short
        Dim jj As Short, kk As Short
        Dim cnt As Integer
        Dim jkn As String
        Dim jjj As String

        If IsDBNull(w1) OrElse Len(w1) < 1 Then
            Sjis2Jis = ""
            Exit Function
        End If

        jkn = ""
        x = Len(w1)
        For cnt = 1 To x
            h = Mid(w1, cnt, 1)
            ' The And with 65535 keeps only the low 16 bits, so a negative Asc value becomes its
            ' unsigned form before it is split into the high byte jj and the low byte kk.
            jc = Asc(h) And 65535
            jj = Val("&h" & Left(Right("0000" & Trim(Hex(jc)), 4), 2))
            kk = Val("&h" & Right(Right("0000" & Trim(Hex(jc)), 4), 2))

            ' Single-byte characters get k = 0. Every input character therefore produces two
            ' output characters, and a single-byte character gets a leading Chr(0).
            If jc <= 256 Then
                k = 0
                j = jc
            Else
                ' This is the same mapping as in CvJis without the hex round trip. For &H82A0,
                ' jj=130 and kk=160 take the else branch, giving k = (130 - 112) * 2 = 36 and j =
                ' 160 - 126 = 34.
                If kk <= 158 Then
                    If jj <= 159 Then
                        k = (jj - 113) * 2 + 1
                    Else
                        k = (jj - 177) * 2 + 1
                    End If
                    If kk >= 128 Then
                        j = kk - 31 - 1
                    Else
                        j = kk - 31
                    End If
                Else
                    If jj <= 159 Then
                        k = (jj - 112) * 2
                    Else
                        k = (jj - 176) * 2
                    End If
                    j = kk - 126
                End If
            End If

            jjj = Chr(k) & Chr(j)
            If jkn = "" Then
                jkn = jjj
            Else
                jkn = jkn & jjj
            End If
        Next

        Sjis2Jis = jkn

    End Function
    '----------------------------------------------------------------------------
    '   機能        :   JIS-SJIS変換
    '   引数        :   w1 変換する文字列
    '   戻り値      :   変換された文字列
    '   機能説明    :   JIS-SJIS 変換を行う
    '   備考        :   
    '----------------------------------------------------------------------------
    Public Shared Function Jis2Sjis(ByVal w1)
        '---------------------------------------------
        ' JIS-SJIS 変換
        '---------------------------------------------
        Dim h As String
        Dim ww As Integer
        Dim ii As Short, jj As Short
        Dim i As Short, j As Short
        Dim cnt As Integer
        Dim ss As Integer, tt As String
        Dim sjn As String
        Dim k As Integer

        If IsDBNull(w1) OrElse Len(w1) < 1 Then
            Jis2Sjis = ""
            Exit Function
        End If
        sjn = ""

        ' The input is read two characters at a time, matching the pairs that Sjis2Jis writes.
        ss = Len(w1) / 2
        For cnt = 1 To ss
            h = Mid(w1, (cnt - 1) * 2 + 1, 2)
            ii = Asc(Mid(h, 1, 1))
            jj = Asc(Mid(h, 2, 1))

            ww = ii * 256 + jj
            ' A Chr(0) lead from Sjis2Jis gives ww equal to the second byte. That byte is emitted
            ' alone, which restores the single-byte character.
            If ww <= 256 Then
                i = 0
                j = ww
                k = j
            Else
                ' Worked example: 36 and 34 give ii ≤ 94, so i = Int(35/2) + 113 = 130. Since ii
                ' is even, j = 34 + 126 = 160, and k = 130 * 256 + 160 = &H82A0, the input of the
                ' Sjis2Jis example.
                If ii <= 94 Then
                    i = Int((ii - 1) / 2) + 113
                Else
                    i = Int((ii - 1) / 2) + 177
                End If

                If ii Mod 2 = 0 Then
                    j = jj + 126
                Else
                    j = jj + 31

                    If j >= 127 Then
                        j = j + 1
                    End If
                End If
                k = i
                k = (k * 256) + j
            End If

            ' Each pair collapses into one character built from the combined 16-bit value.
            tt = Chr(k)
            If sjn = "" Then
                sjn = tt
            Else
                sjn = sjn & tt
            End If
        Next

        Jis2Sjis = sjn

    End Function
    '----------------------------------------------------------------------------
    '   機能        :   16進数から10進数へ変換
    '   引数        :   
    '       Iin :   変換する16進文字列
    '   戻り値      :   変換された10進数
    '   機能説明    :   入力の文字列の長さは2以上あること
    '   備考        :   
    '----------------------------------------------------------------------------
    Private Shared Function Hex2Dec1(ByRef Iin As String) As Integer

        Dim i As Integer
        Dim Chr_Dec As Integer
        Dim ds As Integer
        Dim sum As Integer

        sum = 0
        ' Works like Hex2Dec, but uses Len and Mid on a String. CvJis passes it two-digit slices,
        ' so "A0" gives 0 + 10 * 16 = 160.
        ds = Len(Iin)
        For i = 1 To ds
            Chr_Dec = Val("&h" & Mid(Iin, ds - i + 1, 1)) * (16 ^ (i - 1))
            sum = sum + Chr_Dec
        Next

        Hex2Dec1 = sum

    End Function
    '----------------------------------------------------------------------------
    '   機能        :   10進数から16進数へ変換
    '   引数        :   
    '       Iin int 16進数へ変換する10進数
    '       Sl  int 変換後の桁数
    '   戻り値      :   変換された16進数
    '   機能説明    :   
    '   備考        :   
    '----------------------------------------------------------------------------
    Private Shared Function Dec2Hex1(ByRef Iin As Integer, ByRef Sl As Short) As String
        Dim bc As String = ""
        Dim Digit As Integer
        Dim Moji2 As Integer
        Dim saigo As Short

        saigo = 0
        bc = ""
        Moji2 = Iin
        Digit = 16
        ' Follows the same digit loop as Dec2Hex. CvJis calls it with Sl 4, so ckk 9250 becomes
        ' "2422" before it is cut into two bytes.
        Do While saigo = 0
            Digit = Moji2 Mod 16
            If Len(bc) > 0 Then
                bc = Trim(Hex(Digit)) & bc
            Else
                bc = Trim(Hex(Digit))
            End If
            Moji2 = Moji2 - Digit
            If Moji2 <= 0 Then
                saigo = 1
            Else
                Moji2 = Moji2 / 16
            End If

        Loop
        bc = Microsoft.VisualBasic.Right(New String("0", Sl) & Trim(bc), Sl)
        Dec2Hex1 = bc
    End Function

End Class
