Imports dcmNET

''' <summary>What the program does through MainForm1, as the application framework shows it.</summary>
Public Class ProgramTests
    Implements IDisposable

    ''' <summary>
    ''' Kept so that Dispose can put the process's working folder back after the constructor changes
    ''' it.
    ''' </summary>
    Private ReadOnly m_OldDir As String = Environment.CurrentDirectory
    Private ReadOnly m_Dir As String = NewTempDir()
    Private ReadOnly m_Form As MainForm1

    Public Sub New()
        ' The capture and output folders are made relative to the working folder on Linux.
        Environment.CurrentDirectory = m_Dir
        ' The folder must be changed before the form is made and shown, because by then the
        ' capture and output folders already exist, as the start test checks.
        m_Form = New MainForm1()
        m_Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
        Environment.CurrentDirectory = m_OldDir
    End Sub

    ''' <summary>
    ''' The text is set first and then OnKeyPress is raised with c, so the form's handler sees the
    ''' box already holding the text, as if the key had just been typed.
    ''' </summary>
    Private Sub Key(ByVal box As TextBox, ByVal text As String, ByVal c As Char)
        box.Text = text
        Raise(box, "OnKeyPress", New KeyPressEventArgs(c))
    End Sub

    <Fact>
    Public Sub Start_MakesFoldersSetsIdentityAndShowsWindow()
        ' On Linux the Windows-style path is not rooted, so Path.Combine keeps it as one folder
        ' name under m_Dir, backslashes included.
        Assert.True(Directory.Exists(Path.Combine(m_Dir, "C:\ixrilix\Capture")))
        Assert.True(Directory.Exists(Path.Combine(m_Dir, "C:\ixrilix\GW_DicomData")))
        Assert.Equal("velmerel", StaticProperties.AET)
        Assert.Equal("1.2.392.200243.200.1.999999999", StaticProperties.IMPLEMENTATION_CLASS)
        Assert.Equal("VelmeRel_VER_1.0", StaticProperties.IMPLEMENTATION_VERSION)
        Assert.Equal(65536, StaticProperties.MAXIMUN_LENGTH)
        Assert.True(m_Form.Visible)
        Assert.Equal(New Size(1024, 560), m_Form.Size)
        Assert.Equal("OT", m_Form.Modality.Text)
    End Sub

    <Fact>
    Public Sub PatientEntry_NewStudyPerKeyUpperCasedIdSexAndDevice()
        ' A key in PID starts a new study: its UID begins with the implementation class UID, and
        ' the series UID is the study UID plus .1.
        Key(m_Form.PID, "ab12", "2"c)
        Dim firstStudy As String = m_Form.pubStudy_UID
        Assert.StartsWith("1.2.392.200243.200.1.999999999.", firstStudy)
        Assert.Equal(firstStudy & ".1", m_Form.pubSeries_UID)
        m_Form.pubimageNo = 5
        ' Enter upper-cases the ID and resets the image counter to 0.
        Key(m_Form.PID, "ab12", ChrW(13))
        Assert.Equal("AB12", m_Form.PID.Text)
        Assert.Equal(0, m_Form.pubimageNo)
        ' A key in the kana name also starts a new study, so the UID changes.
        Key(m_Form.pname, "ﾔﾏﾀﾞ", "ﾞ"c)
        Assert.NotEqual(firstStudy, m_Form.pubStudy_UID)

        ' With padding on, Enter left-pads the ID with padstr up to pad桁 characters: 123 with 8
        ' digits becomes 00000123.
        m_Form.padEnabled = True
        m_Form.padstr = "0"
        m_Form.pad桁 = 8
        Key(m_Form.PID, "123", ChrW(13))
        Assert.Equal("00000123", m_Form.PID.Text)

        ' The radio buttons write the sex code into 性別: F for RadioButton2 and M for RadioButton1.
        m_Form.RadioButton2.Checked = True
        Assert.Equal("F", m_Form.性別.Text)
        m_Form.RadioButton1.Checked = True
        Assert.Equal("M", m_Form.性別.Text)
        ' The selected modality is copied to 装置名.
        m_Form.Modality.SelectedItem = "ES"
        Assert.Equal("ES", m_Form.装置名)
    End Sub

    <Fact>
    Public Sub NewPatient_F1AndButtonClearEveryField()
        ' Both the F1 key on the form and the clear button run through the same fill-then-check
        ' loop.
        For Each clear As Action In {Sub() Raise(m_Form, "OnKeyDown", New KeyEventArgs(Keys.F1)), Sub() m_Form.btnClear.PerformClick()}
            For Each box As Control In {m_Form.PID, m_Form.pname, m_Form.漢字氏名, m_Form.性別, m_Form.検査番号, m_Form.検査記述}
                box.Text = "X"
            Next
            m_Form.生年月日.Text = "1970/01/02"
            ' A placeholder study UID checks that clearing also drops the current study.
            m_Form.pubStudy_UID = "1.2"
            clear()
            For Each box As Control In {m_Form.PID, m_Form.pname, m_Form.漢字氏名, m_Form.性別, m_Form.検査番号, m_Form.検査記述}
                Assert.Equal("", box.Text)
            Next
            Assert.Equal("", m_Form.pubStudy_UID)
            ' Modality goes back to OT, the value it shows at start.
            Assert.Equal("OT", m_Form.Modality.Text)
        Next
    End Sub

    <Fact>
    Public Sub Convert_RefusesEmptyIdOrKana()
        Dim capture As String = Path.Combine(m_Dir, "C:\ixrilix\Capture")
        ' An image waits in the capture folder, so only the missing fields stop the conversion;
        ' the last assertion shows the image was left alone.
        Using image As New Bitmap(2, 2)
            image.Save(Path.Combine(capture, "a.bmp"), Imaging.ImageFormat.Bmp)
        End Using
        ' AnswerMessageBoxes closes each box from a timer so that the click does not block;
        ' exactly one message is expected.
        Assert.Equal({"患者IDが入力されていません"}, AnswerMessageBoxes(AddressOf m_Form.変換Bt.PerformClick))
        Assert.Equal("ID未入力", m_Form.メッセージ.Text)
        ' Once the ID is given, the kana name is the next field checked.
        m_Form.PID.Text = "P1"
        Assert.Equal({"患者カナが入力されていません"}, AnswerMessageBoxes(AddressOf m_Form.変換Bt.PerformClick))
        Assert.Equal("カナ未入力", m_Form.メッセージ.Text)
        Assert.True(File.Exists(Path.Combine(capture, "a.bmp")))
    End Sub

    <Fact>
    Public Sub Convert_TurnsEachImageIntoDicomFileAndDeletesIt()
        Dim capture As String = Path.Combine(m_Dir, "C:\ixrilix\Capture")
        Using image As New Bitmap(3, 2)
            ' Row 0 holds pure red, green and blue, and row 1 starts with (1, 2, 3) and is black
            ' after it, giving a known pixel stream; the same image is also saved as a JPEG.
            image.SetPixel(0, 0, Color.FromArgb(255, 0, 0))
            image.SetPixel(1, 0, Color.FromArgb(0, 255, 0))
            image.SetPixel(2, 0, Color.FromArgb(0, 0, 255))
            image.SetPixel(0, 1, Color.FromArgb(1, 2, 3))
            image.Save(Path.Combine(capture, "b.bmp"), Imaging.ImageFormat.Bmp)
            image.Save(Path.Combine(capture, "a.JPG"), Imaging.ImageFormat.Jpeg)
        End Using
        ' A file that is not an image by its extension is not touched, and a .jpg holding text
        ' cannot be read.
        File.WriteAllText(Path.Combine(capture, "note.txt"), "")
        File.WriteAllText(Path.Combine(capture, "c.jpg"), "not an image")
        Key(m_Form.PID, "p001", ChrW(13))
        Key(m_Form.pname, "ﾔﾏﾀﾞ ﾀﾛｳ", "ｳ"c)
        m_Form.漢字氏名.Text = "山田　太郎"
        m_Form.生年月日.Text = "1970/01/02"
        m_Form.RadioButton2.Checked = True
        m_Form.検査番号.Text = "ACC9"
        m_Form.検査記述.Text = "胸部"
        m_Form.Modality.SelectedItem = "ES"
        ' With the current date and time turned off, the study date and time come from 検査日 and
        ' 検査時刻.
        m_Form.chk現在日時.Checked = False
        m_Form.検査日.Value = New Date(2026, 1, 2)
        m_Form.検査時刻.Text = "14:05:09"

        Assert.Equal({"変換終了しました"}, AnswerMessageBoxes(AddressOf m_Form.変換Bt.PerformClick))

        ' An image that cannot be read stays, and no file is made for it.
        Assert.Equal({"c.jpg", "note.txt"}, Directory.GetFiles(capture).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        ' Output files are named by the image name and its number; the images are taken in name
        ' order a, b, c, so c would have been number 3.
        Assert.False(File.Exists(Path.Combine(m_Dir, "C:\ixrilix\GW_DicomData\c_3.DCM")))
        Dim jpeg As String = Path.Combine(m_Dir, "C:\ixrilix\GW_DicomData\a_1.DCM")
        Dim bmp As String = Path.Combine(m_Dir, "C:\ixrilix\GW_DicomData\b_2.DCM")
        Assert.True(File.Exists(jpeg))
        Dim today As Date = Date.Today
        ' The age is one year less until 2 January has passed this year: on 1 January 2026 it is
        ' 55.
        Dim age As Integer = today.Year - 1970 - If(today.Month = 1 AndAlso today.Day < 2, 1, 0)
        ' Tag 0008,0005 declares JIS X 0201 and JIS X 0208, which DumpValue decodes so that names
        ' compare as plain text; the 2 rows and 3 columns match the 3 x 2 bitmap, with 3 samples
        ' of 8 bits in RGB.
        Dim expected As New Dictionary(Of String, String) From {
            {"0008,0005", "\ISO 2022 IR 13\ISO 2022 IR 87"}, {"0008,0016", "1.2.840.10008.5.1.4.1.1.7"},
            {"0008,0020", "20260102"}, {"0008,0030", "140509"}, {"0008,0050", "ACC9"}, {"0008,0060", "ES"},
            {"0008,1030", "胸部"}, {"0010,0010", "ﾔﾏﾀﾞ^ﾀﾛｳ=山田^太郎"}, {"0010,0020", "P001"},
            {"0010,0030", "19700102"}, {"0010,0040", "F"}, {"0010,1010", age & "Y"}, {"0020,0013", "2"},
            {"0028,0002", "3"}, {"0028,0004", "RGB"}, {"0028,0010", "2"}, {"0028,0011", "3"}, {"0028,0100", "8"}}
        For Each pair As KeyValuePair(Of String, String) In expected
            Assert.Equal(pair.Key & " " & pair.Value, pair.Key & " " & DumpValue(bmp, pair.Key))
        Next
        ' The SOP instance UID is the study UID followed by .1 and the image number 2, and the
        ' file meta header repeats it.
        Assert.Equal(DumpValue(bmp, "0020,000d") & ".1.2", DumpValue(bmp, "0008,0018"))
        Assert.Equal(DumpValue(bmp, "0008,0018"), DumpValue(bmp, "0002,0003"))
        ' The bitmap's pixel data is 18 bytes, 3 × 2 pixels × 3 channels, in R, G, B order from
        ' the top row and unpadded.
        Assert.Contains("ff\00\00\00\ff\00\00\00\ff\01\02\03\00\00\00\00\00\00", Run("dcmdump", "+L +P 7fe0,0010 """ & bmp & """"))
        ' a.JPG sorts before b.bmp, so it was handled first and got instance number 1.
        Assert.Equal("1", DumpValue(jpeg, "0020,0013"))
    End Sub

End Class
