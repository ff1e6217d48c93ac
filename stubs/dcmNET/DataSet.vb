' Stand-in for the dcmNET DICOM library, which no registry serves: the settings, the data set and
' its elements, the Part 10 file writer and the encoding rules they share. Only the members that
' the program calls are public.
Imports System.Globalization
Imports dcmNET.Data
Imports dcmNET.Dictionary

Namespace dcmNET

    Public Class StaticProperties
        Public Shared AET As String = ""
        Public Shared IMPLEMENTATION_VERSION As String = ""
        Public Shared IMPLEMENTATION_CLASS As String = ""
        Public Shared MAXIMUN_LENGTH As Integer = 16384
        Public Shared VERBOSE As Boolean = False
    End Class

    Public Class DicomSet
        Private ReadOnly m_Elements As New SortedList(Of UInteger, DicomElement)

        ''' <summary>Adds the element, replacing one with the same tag.</summary>
        Public Sub AddElement(ByVal element As DicomElement)
            m_Elements(element.Tag) = element
        End Sub

        Friend Function Item(ByVal tag As UInteger) As DicomElement
            Dim e As DicomElement = Nothing
            m_Elements.TryGetValue(tag, e)
            Return e
        End Function

        ''' <summary>The elements in tag order, in the given transfer syntax.</summary>
        Friend Function Encode(ByVal transferSyntax As String) As Byte()
            Dim explicitVR As Boolean = transferSyntax <> DicomDictionary.IMPLICIT_LITTLE
            Dim big As Boolean = transferSyntax = DicomDictionary.EXPLICIT_BIG
            Dim charset As DicomElement = Item(&H80005UI)
            Dim charsetName As String = If(charset Is Nothing, "", charset.Text)
            Using ms As New MemoryStream
                For Each e As DicomElement In m_Elements.Values
                    Dim value As Byte() = e.ValueBytes(big, charsetName)
                    WriteNumber(ms, e.Tag >> 16, 2, big)
                    WriteNumber(ms, e.Tag And &HFFFFUI, 2, big)
                    If explicitVR Then
                        ms.Write(Encoding.ASCII.GetBytes(e.VR), 0, 2)
                        If DicomDictionary.IsLongVR(e.VR) Then
                            WriteNumber(ms, 0, 2, big)
                            WriteNumber(ms, value.Length, 4, big)
                        Else
                            WriteNumber(ms, value.Length, 2, big)
                        End If
                    Else
                        WriteNumber(ms, value.Length, 4, big)
                    End If
                    ms.Write(value, 0, value.Length)
                Next
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' The elements behind their group length element (gggg,0000), as command sets and the file
        ''' meta information carry them.
        ''' </summary>
        Friend Function EncodeWithGroupLength(ByVal group As Integer, ByVal transferSyntax As String) As Byte()
            AddElement(New DicomElement(group, 0, "UL", Encode(transferSyntax).Length))
            Return Encode(transferSyntax)
        End Function

        ''' <summary>
        ''' Reads a data set in the given transfer syntax. Values keep their encoded bytes. In
        ''' implicit VR an element takes the VR that keys gives the same tag, else UN.
        ''' </summary>
        Friend Shared Function Decode(ByVal data As Byte(), ByVal transferSyntax As String, ByVal keys As DicomSet) As DicomSet
            Dim result As New DicomSet
            Dim pos As Integer = 0
            While pos < data.Length
                result.AddElement(ReadElement(data, pos, transferSyntax <> DicomDictionary.IMPLICIT_LITTLE, transferSyntax = DicomDictionary.EXPLICIT_BIG, keys))
            End While
            Return result
        End Function

        Private Shared Function ReadElement(ByVal data As Byte(), ByRef pos As Integer, ByVal explicitVR As Boolean, ByVal big As Boolean, ByVal keys As DicomSet) As DicomElement
            Dim group As Integer = CInt(ReadNumber(data, pos, 2, big))
            Dim element As Integer = CInt(ReadNumber(data, pos + 2, 2, big))
            Dim tag As UInteger = (CUInt(group) << 16) Or CUInt(element)
            Dim vr As String = "UN"
            Dim length As Long
            pos += 4
            ' Items and delimiters (group FFFE) carry no VR in any transfer syntax.
            If explicitVR AndAlso group <> &HFFFE Then
                vr = Encoding.ASCII.GetString(data, pos, 2)
                If DicomDictionary.IsLongVR(vr) Then
                    length = ReadNumber(data, pos + 4, 4, big)
                    pos += 8
                Else
                    length = ReadNumber(data, pos + 2, 2, big)
                    pos += 4
                End If
            Else
                length = ReadNumber(data, pos, 4, big)
                pos += 4
                If keys IsNot Nothing AndAlso keys.Item(tag) IsNot Nothing Then vr = keys.Item(tag).VR
            End If
            Dim start As Integer = pos
            Dim value As Byte()
            If length = &HFFFFFFFFL Then
                ' Undefined length: a sequence up to its delimiter, or an item up to its own. The
                ' value keeps the content without that closing delimiter.
                If group <> &HFFFE Then vr = "SQ"
                Dim inner As DicomElement
                Do
                    inner = ReadElement(data, pos, explicitVR, big, keys)
                Loop Until inner.Tag = &HFFFEE00DUI OrElse inner.Tag = &HFFFEE0DDUI
                value = New Byte(pos - 8 - start - 1) {}
            Else
                If pos + length > data.Length Then Throw New InvalidDataException("DICOM element past the end of its data set")
                value = New Byte(CInt(length) - 1) {}
                pos += CInt(length)
            End If
            Array.Copy(data, start, value, 0, value.Length)
            Return New DicomElement(group, element, vr, value)
        End Function

        Friend Shared Sub WriteNumber(ByVal ms As Stream, ByVal value As Long, ByVal size As Integer, ByVal big As Boolean)
            For i As Integer = 0 To size - 1
                ms.WriteByte(CByte((value >> (If(big, size - 1 - i, i) * 8)) And &HFF))
            Next
        End Sub

        Friend Shared Function NumberBytes(ByVal value As Long, ByVal size As Integer, ByVal big As Boolean) As Byte()
            Using ms As New MemoryStream
                WriteNumber(ms, value, size, big)
                Return ms.ToArray()
            End Using
        End Function

        Friend Shared Function ReadNumber(ByVal data As Byte(), ByVal pos As Integer, ByVal size As Integer, ByVal big As Boolean) As Long
            Dim value As Long = 0
            For i As Integer = 0 To size - 1
                value = value Or (CLng(data(pos + i)) << (If(big, size - 1 - i, i) * 8))
            Next
            Return value
        End Function

        ''' <summary>
        ''' Text in the character set of (0008,0005): with ISO 2022 IR 13 / IR 87, single-byte
        ''' characters as JIS X 0201 and other runs in JIS X 0208 between ESC $ B and ESC ( B.
        ''' </summary>
        Friend Shared Function EncodeText(ByVal text As String, ByVal charset As String) As Byte()
            If charset.Contains("IR 192") Then Return Encoding.UTF8.GetBytes(text)
            If Not (charset.Contains("IR 87") OrElse charset.Contains("IR 13")) Then Return Encoding.GetEncoding(28591).GetBytes(text)
            Dim sjis As Encoding = Encoding.GetEncoding("shift_jis")
            Dim jis As Encoding = Encoding.GetEncoding("iso-2022-jp")
            Using ms As New MemoryStream
                Dim i As Integer = 0
                While i < text.Length
                    Dim oneByte As Boolean = sjis.GetByteCount(text.Substring(i, 1)) = 1
                    Dim j As Integer = i + 1
                    While j < text.Length AndAlso (sjis.GetByteCount(text.Substring(j, 1)) = 1) = oneByte
                        j += 1
                    End While
                    Dim run As Byte() = If(oneByte, sjis, jis).GetBytes(text.Substring(i, j - i))
                    ms.Write(run, 0, run.Length)
                    i = j
                End While
                Return ms.ToArray()
            End Using
        End Function
    End Class

End Namespace

Namespace dcmNET.Data

    Public Class DicomElement
        Friend ReadOnly Tag As UInteger
        Friend ReadOnly VR As String
        Friend ReadOnly Value As Object

        ''' <summary>Value: a String, a String() of several values, the encoded Byte() or a number.</summary>
        Public Sub New(ByVal group As Integer, ByVal element As Integer, ByVal vr As String, ByVal value As Object)
            Tag = (CUInt(group) << 16) Or CUInt(element)
            Me.VR = vr
            Me.Value = value
        End Sub

        Friend ReadOnly Property Text As String
            Get
                If TypeOf Value Is Byte() Then Return Encoding.ASCII.GetString(DirectCast(Value, Byte())).TrimEnd(" "c, ChrW(0))
                Return Convert.ToString(Value, CultureInfo.InvariantCulture)
            End Get
        End Property

        ''' <summary>The value as stored, padded to an even length.</summary>
        Friend Function ValueBytes(ByVal big As Boolean, ByVal charset As String) As Byte()
            Dim bytes As Byte()
            Dim size As Integer = DicomDictionary.NumberSize(VR)
            If TypeOf Value Is Byte() Then
                bytes = DirectCast(Value, Byte())
            ElseIf size > 0 Then
                bytes = DicomSet.NumberBytes(Convert.ToInt64(Value, CultureInfo.InvariantCulture), size, big)
            Else
                Dim s As String
                If TypeOf Value Is String() Then
                    s = String.Join("\", DirectCast(Value, String()))
                Else
                    s = Convert.ToString(Value, CultureInfo.InvariantCulture)
                End If
                bytes = If(VR = "UI", Encoding.ASCII.GetBytes(s), DicomSet.EncodeText(s, charset))
            End If
            If bytes.Length Mod 2 = 0 Then Return bytes
            Dim padded As Byte() = New Byte(bytes.Length) {}
            Array.Copy(bytes, padded, bytes.Length)
            padded(bytes.Length) = If(DicomDictionary.PadsWithZero(VR), CByte(0), CByte(32))
            Return padded
        End Function
    End Class

    Public Class DicomFile
        Private ReadOnly m_DataSet As DicomSet

        Public Property TransferSyntaxUID As String = DicomDictionary.IMPLICIT_LITTLE

        Public Sub New(ByVal dataSet As DicomSet)
            m_DataSet = dataSet
        End Sub

        ''' <summary>
        ''' A Part 10 file: 128-byte preamble, "DICM", the group 0002 meta information in explicit
        ''' VR little endian, then the data set in TransferSyntaxUID.
        ''' </summary>
        Public Sub Write(ByVal path As String)
            Dim meta As New DicomSet
            meta.AddElement(New DicomElement(2, 1, "OB", New Byte() {0, 1}))
            meta.AddElement(New DicomElement(2, 2, "UI", TextOf(&H80016UI)))
            meta.AddElement(New DicomElement(2, 3, "UI", TextOf(&H80018UI)))
            meta.AddElement(New DicomElement(2, &H10, "UI", TransferSyntaxUID))
            meta.AddElement(New DicomElement(2, &H12, "UI", StaticProperties.IMPLEMENTATION_CLASS))
            meta.AddElement(New DicomElement(2, &H13, "SH", StaticProperties.IMPLEMENTATION_VERSION))
            Using fs As New FileStream(path, FileMode.Create, FileAccess.Write)
                fs.Write(New Byte(127) {}, 0, 128)
                fs.Write(Encoding.ASCII.GetBytes("DICM"), 0, 4)
                For Each part As Byte() In {meta.EncodeWithGroupLength(2, DicomDictionary.EXPLICIT_LITTLE), m_DataSet.Encode(TransferSyntaxUID)}
                    fs.Write(part, 0, part.Length)
                Next
            End Using
        End Sub

        Private Function TextOf(ByVal tag As UInteger) As String
            Dim e As DicomElement = m_DataSet.Item(tag)
            Return If(e Is Nothing, "", e.Text)
        End Function
    End Class

End Namespace

Namespace dcmNET.Dictionary

    ''' <summary>The transfer syntaxes and the value representation rules of the encoding.</summary>
    Public NotInheritable Class DicomDictionary
        Public Const IMPLICIT_LITTLE As String = "1.2.840.10008.1.2"
        Public Const EXPLICIT_LITTLE As String = "1.2.840.10008.1.2.1"
        Public Const EXPLICIT_BIG As String = "1.2.840.10008.1.2.2"

        Private Sub New()
        End Sub

        ''' <summary>VRs whose explicit VR header has two reserved bytes and a 4-byte length.</summary>
        Friend Shared Function IsLongVR(ByVal vr As String) As Boolean
            Return Array.IndexOf({"OB", "OD", "OF", "OL", "OV", "OW", "SQ", "SV", "UC", "UN", "UR", "UT", "UV"}, vr) >= 0
        End Function

        ''' <summary>Byte size of a binary integer VR, 0 for the others.</summary>
        Friend Shared Function NumberSize(ByVal vr As String) As Integer
            Select Case vr
                Case "US", "SS" : Return 2
                Case "UL", "SL" : Return 4
                Case Else : Return 0
            End Select
        End Function

        Friend Shared Function PadsWithZero(ByVal vr As String) As Boolean
            Return vr = "UI" OrElse IsLongVR(vr) AndAlso vr <> "UC" AndAlso vr <> "UR" AndAlso vr <> "UT"
        End Function
    End Class

End Namespace
