' Converts one image file into an uncompressed RGB DICOM file, filling patient and study tags from
' values a caller sets beforehand. The caller fills the p properties (source path, one or two
' output paths, UIDs, patient and exam fields) and then calls Creating_dicom. That method reads
' the pixels through dntCnvImg with up to three attempts and builds the patient-name bytes. It
' then assembles a DicomSet, writes it, deletes the source and optionally writes a second copy.
' m_Flag_Running is decremented atomically when the method ends by either path, so another thread
' can poll it.
Imports dcmNET
Imports dcmNET.Data
Imports dcmNET.Dictionary
Imports System.Text
Partial Public Class F_CrageDicom
    Inherits System.Windows.Forms.Form

    Dim s_time As Integer
    Dim m_path As String
    ''' <summary>
    ''' Fields ending in r back the same-named p properties, and Creating_dicom reads these fields
    ''' directly, so every one it uses must be set before the call.
    ''' </summary>
    Dim SOPIns_UIDr As String
    Dim ImpClsUIDr As String
    Dim 文字セットr As String
    Dim imageNor As Integer
    Dim PIDr As String
    Dim PNAMEr As String
    Dim PKNAMEr As String
    Dim PSEXr As String
    Dim Pbirthdayr As String
    Dim Study_UIDr As String
    Dim Series_UIDr As String
    Dim 検査日r As String
    Dim 検査時刻r As String
    Dim 検査装置r As String
    Dim 検査記述r As String
    Dim 施設名r As String
    Dim AGEr As String
    Dim LoadNamer As String
    Dim SaveName1r As String
    Dim SaveName2r As String
    Dim 検査番号r As String
    ''' <summary>
    ''' Starts at 1 and is decremented once Creating_dicom finishes both writes or gives up on an
    ''' unreadable source.
    ''' </summary>
    Public m_Flag_Running As Integer = 1

    Public Property dicomstartp() As Integer
        Get
            Return s_time
        End Get
        Set(ByVal value As Integer)
            s_time = value
        End Set
    End Property

    Public Property SOPIns_UIDp() As String
        Get
            Return SOPIns_UIDr
        End Get
        Set(ByVal value As String)
            SOPIns_UIDr = value
        End Set
    End Property

    Public Property ImpClsUIDp() As String
        Get
            Return ImpClsUIDr
        End Get
        Set(ByVal value As String)
            ImpClsUIDr = value
        End Set
    End Property

    Public Property 文字セットp() As String
        Get
            Return 文字セットr
        End Get
        Set(ByVal value As String)
            文字セットr = value
        End Set
    End Property

    Public Property imageNop() As Integer
        Get
            Return imageNor
        End Get
        Set(ByVal value As Integer)
            imageNor = value
        End Set
    End Property

    Public Property PIDp() As String
        Get
            Return PIDr
        End Get
        Set(ByVal value As String)
            PIDr = value
        End Set
    End Property

    Public Property PNAMEp() As String
        Get
            Return PNAMEr
        End Get
        Set(ByVal value As String)
            PNAMEr = value
        End Set
    End Property

    Public Property PKNAMEp() As String
        Get
            Return PKNAMEr
        End Get
        Set(ByVal value As String)
            PKNAMEr = value
        End Set
    End Property

    Public Property PSEXp() As String
        Get
            Return PSEXr
        End Get
        Set(ByVal value As String)
            PSEXr = value
        End Set
    End Property

    Public Property Pbirthdayp() As String
        Get
            Return Pbirthdayr
        End Get
        Set(ByVal value As String)
            Pbirthdayr = value
        End Set
    End Property

    Public Property Study_UIDp() As String
        Get
            Return Study_UIDr
        End Get
        Set(ByVal value As String)
            Study_UIDr = value
        End Set
    End Property

    Public Property Series_UIDp() As String
        Get
            Return Series_UIDr
        End Get
        Set(ByVal value As String)
            Series_UIDr = value
        End Set
    End Property

    Public Property 検査日p() As String
        Get
            Return 検査日r
        End Get
        Set(ByVal value As String)
            検査日r = value
        End Set
    End Property

    Public Property 検査時刻p() As String
        Get
            Return 検査時刻r
        End Get
        Set(ByVal value As String)
            検査時刻r = value
        End Set
    End Property

    Public Property 検査装置p() As String
        Get
            Return 検査装置r
        End Get
        Set(ByVal value As String)
            検査装置r = value
        End Set
    End Property

    Public Property 検査記述p() As String
        Get
            Return 検査記述r
        End Get
        Set(ByVal value As String)
            検査記述r = value
        End Set
    End Property

    Public Property 検査番号p() As String
        Get
            Return 検査番号r
        End Get
        Set(ByVal value As String)
            検査番号r = value
        End Set
    End Property

    Public Property 施設名p() As String
        Get
            Return 施設名r
        End Get
        Set(ByVal value As String)
            施設名r = value
        End Set
    End Property

    Public Property AGEp() As String
        Get
            Return AGEr
        End Get
        Set(ByVal value As String)
            AGEr = value
        End Set
    End Property

    Public Property LoadNamep() As String
        Get
            Return LoadNamer
        End Get
        Set(ByVal value As String)
            LoadNamer = value
        End Set
    End Property

    Public Property SaveName1p() As String
        Get
            Return SaveName1r
        End Get
        Set(ByVal value As String)
            SaveName1r = value
        End Set
    End Property

    Public Property SaveName2p() As String
        Get
            Return SaveName2r
        End Get
        Set(ByVal value As String)
            SaveName2r = value
        End Set
    End Property

    ''' <summary>
    ''' Runs synchronously and pumps the message loop with DoEvents while it sleeps. It either
    ''' leaves the source in place on a failed read, or writes SaveName1r, deletes LoadNamer and
    ''' optionally writes SaveName2r.
    ''' </summary>
    Public Sub Creating_dicom()
        Dim SetStripname(), SetStripname2() As Byte
        Dim SetStripname3() As Byte
        Const DefCharEncodeJIS As String = "iso-2022-jp"

        Dim utf16 As System.Text.Encoding

        utf16 = System.Text.Encoding.GetEncoding("utf-16")

        Dim shiftJis As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        Dim iso2022jp As System.Text.Encoding = System.Text.Encoding.GetEncoding(DefCharEncodeJIS)

        '=読み込み
        Dim cnvimg As dntCnvImg
        Dim BytePixel() As Byte = Nothing
        Dim RetCode As Long
        Dim BytePixel_End As Long

        cnvimg = New dntCnvImg
        Dim reConerror As Integer = 0
        Dim ConvWidth As Integer
        Dim ConvHeight As Integer

        ' reConerror counts attempts. On success it is set to 3 and then incremented to 4, which
        ' ends the loop without sleeping. On failures it goes 1 and 2 with a one-second sleep
        ' after each, then reaches 3 and exits, so there are at most three tries.
        Do
            'FILE内ピクセルデータ開く
            RetCode = cnvimg.ConvOpen(LoadNamer)
            If RetCode = cnvimg.RC_OK Then
                'ピクセルデータ内のサイズ(高さ)を返す
                RetCode = cnvimg.ConvGetSize(ConvWidth, ConvHeight)
                If RetCode = cnvimg.RC_OK Then

                    ' The buffer holds 3 bytes per pixel. A 640x480 image gives 921600 bytes, last
                    ' index 921599, matching the 3 samples of 8 bits declared in group 40 below.
                    BytePixel_End = (ConvWidth * ConvHeight * 3) - 1
                    ReDim BytePixel(BytePixel_End)

                    'ピクセルデータ取得
                    RetCode = cnvimg.ConvGetData(BytePixel)
                    If RetCode = cnvimg.RC_OK Then reConerror = 3
                End If
            End If
            '閉じる
            cnvimg.ConvClose()
            reConerror += 1
            If reConerror < 3 Then
                System.Threading.Thread.Sleep(1000)
            End If
            My.Application.DoEvents()
        Loop While reConerror < 3

        ' RetCode here is from the last attempt only. A failure at ConvOpen, ConvGetSize or
        ' ConvGetData all end up on the early exit below.
        cnvimg.ConvClose()
        ' After three failed reads nothing is written and the source stays.
        If RetCode <> cnvimg.RC_OK Then
            System.Threading.Interlocked.Add(m_Flag_Running, -1)
            Exit Sub
        End If

        '==============================================================

        Dim BPAN As Byte() = utf16.GetBytes(Replace(Trim(PNAMEr) & "=", " ", "^"))
        SetStripname = System.Text.Encoding.Convert(utf16, shiftJis, BPAN)
        Dim BPAK As Byte()
        ' With no second name, the PN value is just the alphabetic group ending in =, copied byte
        ' for byte.
        If PKNAMEr = "" Then
            Dim i0 As Integer
            Dim pnamsize As Integer
            pnamsize = SetStripname.Length
            ReDim SetStripname2(pnamsize - 1)
            For i0 = 0 To SetStripname.Length - 1
                SetStripname2(i0) = SetStripname(i0)
            Next
        Else
            ' Here full-width spaces become ^. The result is encoded in ISO-2022-JP, so its bytes
            ' carry their own escape sequences.
            BPAK = utf16.GetBytes(Replace(Trim(PKNAMEr), "　", "^"))
            SetStripname3 = System.Text.Encoding.Convert(utf16, iso2022jp, BPAK)
            Dim names As Integer
            Dim i0 As Integer
            ' The PN value is the Shift_JIS bytes followed directly by the ISO-2022-JP bytes. It
            ' is passed as a raw byte array so the library does not re-encode it.
            names = SetStripname.Length + SetStripname3.Length
            ReDim SetStripname2(names - 1)
            For i0 = 0 To SetStripname.Length - 1
                SetStripname2(i0) = SetStripname(i0)
            Next
            For i0 = 0 To SetStripname3.Length - 1
                SetStripname2(i0 + SetStripname.Length) = SetStripname3(i0)
            Next
        End If

        ' Tag numbers below are decimal. For example, group 8 is 0x0008, 32 is 0x0020, 40 is
        ' 0x0028, and element 4144 is 0x1030.
        Dim Newobj As New DicomSet

        '新たにDICOM オブジェクトの作成
        Newobj.AddElement(New DicomElement(8, 5, "CS", 文字セットr))
        '文字セット

        Newobj.AddElement(New DicomElement(8, 8, "CS", {"DERIVED", "SECONDARY"}))
        Newobj.AddElement(New DicomElement(8, 22, "UI", "1.2.840.10008.5.1.4.1.1.7")) '画像保存
        Newobj.AddElement(New DicomElement(8, 24, "UI", SOPIns_UIDr))
        ' The same exam date fills elements 0x0020, 0x0022 and 0x0023, and the same exam time
        ' fills 0x0030, 0x0032 and 0x0033 below.
        Newobj.AddElement(New DicomElement(8, 32, "DA", 検査日r))
        Newobj.AddElement(New DicomElement(8, 34, "DA", 検査日r))
        Newobj.AddElement(New DicomElement(8, 35, "DA", 検査日r))
        Newobj.AddElement(New DicomElement(8, 48, "TM", 検査時刻r))
        Newobj.AddElement(New DicomElement(8, 50, "TM", 検査時刻r))
        Newobj.AddElement(New DicomElement(8, 51, "TM", 検査時刻r))
        Newobj.AddElement(New DicomElement(8, 80, "SH", 検査番号r))
        Newobj.AddElement(New DicomElement(8, 96, "CS", 検査装置r))
        Newobj.AddElement(New DicomElement(8, 100, "CS", "DI"))
        Newobj.AddElement(New DicomElement(8, 112, "LO", "AccToCrete"))
        Newobj.AddElement(New DicomElement(8, 128, "LO", 施設名r))
        Newobj.AddElement(New DicomElement(8, 144, "PN", ""))
        Newobj.AddElement(New DicomElement(8, 4144, "LO", 検査記述r))
        ' Uses the combined byte array built above rather than a string.
        Newobj.AddElement(New DicomElement(16, 16, "PN", SetStripname2))
        Newobj.AddElement(New DicomElement(16, 32, "LO", PIDr))
        Newobj.AddElement(New DicomElement(16, 48, "DA", Pbirthdayr))
        Newobj.AddElement(New DicomElement(16, 64, "CS", PSEXr))
        Newobj.AddElement(New DicomElement(16, 4112, "AS", AGEr))
        Newobj.AddElement(New DicomElement(32, 13, "UI", Study_UIDr))
        Newobj.AddElement(New DicomElement(32, 14, "UI", Series_UIDr))
        Newobj.AddElement(New DicomElement(32, 16, "SH", ""))
        ' Elements 0x0011 and 0x0012 are fixed at 1, and 0x0013 takes imageNor, so the caller sets
        ' the instance number.
        Newobj.AddElement(New DicomElement(32, 17, "IS", 1))
        Newobj.AddElement(New DicomElement(32, 18, "IS", 1))
        Newobj.AddElement(New DicomElement(32, 19, "IS", imageNor))
        ' Three samples, RGB, planar configuration 0 (interleaved R,G,B per pixel), one frame.
        ' Rows take ConvHeight and columns take ConvWidth. These must agree with the buffer layout
        ' read above.
        Newobj.AddElement(New DicomElement(40, 2, "US", 3))
        Newobj.AddElement(New DicomElement(40, 4, "CS", "RGB"))
        Newobj.AddElement(New DicomElement(40, 6, "US", 0))
        Newobj.AddElement(New DicomElement(40, 8, "US", 1))
        Newobj.AddElement(New DicomElement(40, 16, "US", ConvHeight))
        Newobj.AddElement(New DicomElement(40, 17, "US", ConvWidth))
        ' 8 bits allocated and stored with high bit 7 and unsigned pixels. The smallest and
        ' largest values are declared as 0 and 255 in the lines after.
        Newobj.AddElement(New DicomElement(40, 256, "US", 8))
        Newobj.AddElement(New DicomElement(40, 257, "US", 8))
        Newobj.AddElement(New DicomElement(40, 258, "US", 7))
        Newobj.AddElement(New DicomElement(40, 259, "US", 0))
        Newobj.AddElement(New DicomElement(40, 262, "US", 0))
        Newobj.AddElement(New DicomElement(40, 263, "US", 255))
        ' A centre of 127 with a width of 255 spans the full 0..255 range of 8-bit samples.
        Newobj.AddElement(New DicomElement(40, 4176, "DS", "127."))
        Newobj.AddElement(New DicomElement(40, 4177, "DS", "255."))

        ' Group 32736 is 0x7FE0 and element 16 is 0x0010, the pixel data element. It carries the
        ' whole interleaved buffer.
        Newobj.AddElement(New DicomElement(32736, 16, "OB", BytePixel))
        My.Application.DoEvents()
        Dim newdcm As New DicomFile(Newobj)
        ' Sets Explicit VR Little Endian, so the pixel bytes are stored uncompressed.
        newdcm.TransferSyntaxUID = "1.2.840.10008.1.2.1"
        ' 書き込み(オリジナル)
        newdcm.Write(SaveName1r)
        ' The source is removed only after the first write returns. If that write throws, the
        ' source remains and the flag is not decremented.
        System.IO.File.Delete(LoadNamer)
        My.Application.DoEvents()
        System.Threading.Thread.Sleep(500)
        ' An empty SaveName2r skips the second copy. Otherwise the same DicomFile object is
        ' written again.
        If SaveName2r = "" Then
            ' 何もしない
        Else
            newdcm.Write(SaveName2r)
        End If
        ' Reached only after the requested writes, bringing the flag from its initial 1 down to 0
        ' for a single run.
        System.Threading.Interlocked.Add(m_Flag_Running, -1)
    End Sub

    Private Sub closeform()
        Me.Close()
    End Sub

End Class
