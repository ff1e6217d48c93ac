''' <summary>
''' LenB and MidB: lengths and substrings counted in bytes of the ANSI code page of the current
''' culture (Shift_JIS under a Japanese one).
''' </summary>
Public Class VBStrings

    Private Shared Function AnsiEncoding() As System.Text.Encoding
        Return System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage)
    End Function

    Public Shared Function lenB(ByVal str As String) As Integer
        Return AnsiEncoding().GetByteCount(If(str, ""))
    End Function

    ''' <summary>The bytes from the 1-based byte position start, length bytes long, as text.</summary>
    Public Shared Function MidB(ByVal str As String, ByVal start As Integer, ByVal length As Integer) As String
        Dim ansi As System.Text.Encoding = AnsiEncoding()
        Dim bytes As Byte() = ansi.GetBytes(If(str, ""))
        Dim count As Integer = Math.Max(0, Math.Min(length, bytes.Length - start + 1))
        Return ansi.GetString(bytes, start - 1, count)
    End Function

End Class
