''' <summary>dntCnvImg: reading an image's pixels as interleaved RGB.</summary>
Public Class CnvImgTests
    Implements IDisposable

    Private ReadOnly m_Dir As String = NewTempDir()
    Private ReadOnly m_Conv As New dntCnvImg()

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing here matters because the open image is shared by every dntCnvImg instance, as
        ' ErrorCodes shows, and it would block the next test's ConvOpen.
        m_Conv.ConvClose()
    End Sub

    Private Function SaveImage(ByVal width As Integer, ByVal height As Integer) As String
        Dim name As String = Path.Combine(m_Dir, "image.bmp")
        Using image As New Bitmap(width, height, Imaging.PixelFormat.Format24bppRgb)
            For y As Integer = 0 To height - 1
                For x As Integer = 0 To width - 1
                    ' Pixel (x, y) gets red x, green y and blue x + y + 100, so each channel can
                    ' be checked from its coordinates; for a 5 x 3 image the largest blue is 4 + 2
                    ' + 100 = 106.
                    image.SetPixel(x, y, Color.FromArgb(x, y, x + y + 100))
                Next
            Next
            image.Save(name, Imaging.ImageFormat.Bmp)
        End Using
        Return name
    End Function

    <Fact>
    Public Sub ReadsSizeAndRgbPixelsOfPaddedRows()
        ' 5 pixels of 3 bytes make 15, so each row of the locked image is padded to a stride of 16.
        Assert.Equal(m_Conv.RC_OK, m_Conv.ConvOpen(SaveImage(5, 3)))
        Dim width, height As Long
        Assert.Equal(m_Conv.RC_OK, m_Conv.ConvGetSize(width, height))
        Assert.Equal({5L, 3L}, {width, height})
        ' The buffer is exactly width × height × 3 = 45 bytes, because rows come back unpadded,
        ' one after another from the top, in R, G, B order.
        Dim pixels(5 * 3 * 3 - 1) As Byte
        Assert.Equal(m_Conv.RC_OK, m_Conv.ConvGetData(pixels))
        Dim expected As New List(Of Byte)
        For y As Integer = 0 To 2
            For x As Integer = 0 To 4
                expected.AddRange({CByte(x), CByte(y), CByte(x + y + 100)})
            Next
        Next
        Assert.Equal(expected.ToArray(), pixels)
    End Sub

    <Fact>
    Public Sub ErrorCodes()
        Dim pixels(2) As Byte
        ' Before any open, both queries report RC_NG_DONTOPEN; the zero literals only fill the
        ' size arguments.
        Assert.Equal(m_Conv.RC_NG_DONTOPEN, m_Conv.ConvGetSize(0, 0))
        Assert.Equal(m_Conv.RC_NG_DONTOPEN, m_Conv.ConvGetData(pixels))

        Dim text As String = Path.Combine(m_Dir, "not-an-image.bmp")
        File.WriteAllText(text, "text")
        Assert.Equal(m_Conv.RC_NG_ERROPEN, m_Conv.ConvOpen(text))

        ' A failed open leaves nothing open; a second open is refused, by any instance.
        Dim image As String = SaveImage(2, 2)
        Assert.Equal(m_Conv.RC_OK, m_Conv.ConvOpen(image))
        Assert.Equal(m_Conv.RC_NG_DONEOPEN, New dntCnvImg().ConvOpen(image))
        Dim width, height As Long
        ' The size is read through a brand-new instance, which shows the open image is shared
        ' state, not kept per object.
        Assert.Equal(m_Conv.RC_OK, New dntCnvImg().ConvGetSize(width, height))
        Assert.Equal({2L, 2L}, {width, height})

        ' This buffer is 11 bytes, one short of 2 × 2 × 3 = 12, and ConvGetData refuses it.
        Dim tooSmall(2 * 2 * 3 - 2) As Byte
        Assert.Equal(m_Conv.RC_NG_ERRBUFSIZE, m_Conv.ConvGetData(tooSmall))
        m_Conv.ConvClose()
        ' After ConvClose the same file opens again, so the refused second open left nothing
        ' behind.
        Assert.Equal(m_Conv.RC_OK, m_Conv.ConvOpen(image))
    End Sub

End Class
