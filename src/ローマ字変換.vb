''' <summary>
''' ローマ字変換: half-width katakana to Hepburn romaji in capital letters, for the alphabetic
''' group of a Japanese patient name.
''' </summary>
Public Class ローマ字変換

    Private Shared ReadOnly m_Table As Dictionary(Of String, String) = MakeTable()

    Private Shared Function MakeTable() As Dictionary(Of String, String)
        Dim kana As String() = ("ｱ ｲ ｳ ｴ ｵ ｶ ｷ ｸ ｹ ｺ ｻ ｼ ｽ ｾ ｿ ﾀ ﾁ ﾂ ﾃ ﾄ ﾅ ﾆ ﾇ ﾈ ﾉ ﾊ ﾋ ﾌ ﾍ ﾎ ﾏ ﾐ ﾑ ﾒ ﾓ ﾔ ﾕ ﾖ " &
            "ﾗ ﾘ ﾙ ﾚ ﾛ ﾜ ｦ ﾝ ｧ ｨ ｩ ｪ ｫ ｬ ｭ ｮ ｯ ｰ ｶﾞ ｷﾞ ｸﾞ ｹﾞ ｺﾞ ｻﾞ ｼﾞ ｽﾞ ｾﾞ ｿﾞ ﾀﾞ ﾁﾞ ﾂﾞ ﾃﾞ ﾄﾞ " &
            "ﾊﾞ ﾋﾞ ﾌﾞ ﾍﾞ ﾎﾞ ﾊﾟ ﾋﾟ ﾌﾟ ﾍﾟ ﾎﾟ ｳﾞ").Split(" "c)
        Dim romaji As String() = ("A I U E O KA KI KU KE KO SA SHI SU SE SO TA CHI TSU TE TO NA NI NU NE NO HA HI FU HE HO MA MI MU ME MO YA YU YO " &
            "RA RI RU RE RO WA O N A I U E O YA YU YO - - GA GI GU GE GO ZA JI ZU ZE ZO DA JI ZU DE DO " &
            "BA BI BU BE BO PA PI PU PE PO VU").Split(" "c)
        Dim table As New Dictionary(Of String, String)
        For i As Integer = 0 To kana.Length - 1
            table(kana(i)) = romaji(i)
        Next
        Return table
    End Function

    ''' <summary>
    ''' ﾞ and ﾟ voice the kana before them; small ｬ ｭ ｮ join the syllable before (ｷｬ KYA, ｼｬ SHA),
    ''' as do small ｧ ｨ ｩ ｪ ｫ (ﾌｧ FA); ｯ doubles the next consonant (ｯﾁ TCHI); ﾝ is N, M before B,
    ''' M and P; ｰ is dropped. Other characters pass through.
    ''' </summary>
    Public Shared Function kana2ro(ByVal kana As String) As String
        Dim result As New System.Text.StringBuilder
        Dim lastSyllable As Integer = -1   'where the romaji of the last kana syllable starts
        Dim doubling As Boolean = False
        Dim hatsuon As Boolean = False
        Dim i As Integer = 0
        While i < kana.Length
            Dim c As String = kana.Substring(i, 1)
            If i + 1 < kana.Length AndAlso m_Table.ContainsKey(kana.Substring(i, 2)) Then c = kana.Substring(i, 2)
            i += c.Length
            Dim ro As String = Nothing
            If Not m_Table.TryGetValue(c, ro) Then
                result.Append(c)
                lastSyllable = -1
                doubling = False
                hatsuon = False
                Continue While
            End If
            Dim last As String = If(lastSyllable < 0, "", result.ToString(lastSyllable, result.Length - lastSyllable))
            Select Case c
                Case "ｰ"
                Case "ｯ"
                    doubling = True
                Case "ｬ", "ｭ", "ｮ"
                    If last.EndsWith("I") AndAlso last.Length > 1 Then
                        ' SHI, CHI and JI lose their I (SHA); the others change it to Y (KYA).
                        result.Length -= 1
                        result.Append(If(last.EndsWith("HI") AndAlso last <> "HI" OrElse last.EndsWith("JI"), "", "Y") & ro.Substring(1))
                    Else
                        lastSyllable = result.Length
                        result.Append(ro)
                    End If
                Case "ｧ", "ｨ", "ｩ", "ｪ", "ｫ"
                    If last = "U" Then
                        result.Length -= 1
                        result.Append("W" & ro)
                    ElseIf last.Length > 1 Then
                        result.Length -= 1
                        result.Append(ro)
                    Else
                        lastSyllable = result.Length
                        result.Append(ro)
                    End If
                Case Else
                    If hatsuon AndAlso "BMP".Contains(ro.Substring(0, 1)) Then result(result.Length - 1) = "M"c
                    If doubling AndAlso Not "AIUEON".Contains(ro.Substring(0, 1)) Then result.Append(If(ro.StartsWith("CH"), "T", ro.Substring(0, 1)))
                    lastSyllable = result.Length
                    result.Append(ro)
                    doubling = False
                    hatsuon = (c = "ﾝ")
            End Select
        End While
        Return result.ToString()
    End Function

End Class
