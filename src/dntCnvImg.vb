' Loads an image file into Shared state and copies its pixels into a caller's byte buffer as
' packed RGB triples, sharing the rows among up to two background workers. Calls are expected in
' order: ConvOpen loads the bitmap and picks the worker count, ConvGetSize reports the size so the
' caller can allocate width*height*3 bytes, ConvGetData locks the pixels and runs the workers, and
' ConvClose frees the bitmap. The Shared flag m_Flag_RunThread stops a second ConvGetData from
' starting while one runs, and ConvClose waits for it to clear. Every public call returns one of
' the RC_ codes: zero on success, negative on failure.
Option Explicit On
Option Strict On

Imports System.IO.Path
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Threading

'--------------------------------------------------------------------------------
' クラス変換ｸﾗｽ
' 構造：
'   |- 変換スレッドｸﾗｽ
'--------------------------------------------------------------------------------
Public Class dntCnvImg
    '戻り値
    Public ReadOnly RC_OK As Long = 0
    ''' <summary>
    ''' Returned by ConvOpen when an image is already open, since only one may be open at a time.
    ''' </summary>
    Public ReadOnly RC_NG_DONEOPEN As Long = -1
    ''' <summary>
    ''' Returned by ConvGetSize and ConvGetData when no image is open.
    ''' </summary>
    Public ReadOnly RC_NG_DONTOPEN As Long = -2
    ''' <summary>
    ''' Returned by ConvOpen when the Bitmap constructor throws; the Shared image stays Nothing.
    ''' </summary>
    Public ReadOnly RC_NG_ERROPEN As Long = -3

    ''' <summary>
    ''' Returned when the buffer is Nothing or holds fewer than width*height*3 bytes.
    ''' </summary>
    Public ReadOnly RC_NG_ERRBUFSIZE As Long = -10
    ''' <summary>
    ''' Returned when another ConvGetData call already holds the run flag.
    ''' </summary>
    Public ReadOnly RC_NG_ERRDONECONV As Long = -11
    ''' <summary>
    ''' Returned when LockBits throws; the Finally block still clears the run flag.
    ''' </summary>
    Public ReadOnly RC_NG_ERRSRCLOCK As Long = -12
    ''' <summary>
    ''' Returned when any worker does not finish before the shared 60-second deadline.
    ''' </summary>
    Public ReadOnly RC_NG_ERRCONVTIMEOUT As Long = -20

    '変換スレッドの深さ
    Private Const DEF_CONV_THREAD_MAX As Integer = 2
    '変換タイムアウト
    Private Const DEF_CONV_THREAD_TIMEOUT As Integer = 60000

    ''' <summary>
    ''' The image, its size and its lock data are Shared, so one image at a time is open across all
    ''' instances, and the row workers read the lock data without holding a reference to an instance.
    ''' </summary>
    Private Shared m_PicBox As Bitmap = Nothing
    Private Shared m_PicX As Long
    Private Shared m_PicY As Long
    Private Shared m_PicBoxLockRect As Rectangle = Nothing
    Private Shared m_PicBoxLockBitmapData As BitmapData
    ''' <summary>
    ''' Set by ConvOpen to min(height, DEF_CONV_THREAD_MAX), so an image one row high gets one
    ''' worker, not one worker with no rows.
    ''' </summary>
    Private Shared m_ThreadCount As Integer
    ''' <summary>
    ''' Zero when idle and one while ConvGetData runs; every access goes through Interlocked.
    ''' </summary>
    Private Shared m_Flag_RunThread As Integer = 0

    '------------------------------------------------------------------------
    ' 画像のオープン処理を行います。
    '------------------------------------------------------------------------
    Public Function ConvOpen(ByVal param_pstr_SrcImgFilename As String) As Long
        ' Refuses to replace an open image, which would leak the earlier bitmap.
        If m_PicBox IsNot Nothing Then
            Return RC_NG_DONEOPEN
        End If

        Try
            m_PicBox = New Bitmap(param_pstr_SrcImgFilename)

            m_PicX = m_PicBox.Width
            m_PicY = m_PicBox.Height
            If m_PicY < DEF_CONV_THREAD_MAX Then
                m_ThreadCount = CInt(m_PicY)
            Else
                m_ThreadCount = DEF_CONV_THREAD_MAX
            End If
            Return RC_OK
        Catch ex As System.Exception
            m_PicBox = Nothing
            Return RC_NG_ERROPEN
        End Try
    End Function

    '------------------------------------------------------------------------
    ' 画像のクローズ処理を行います。
    '------------------------------------------------------------------------
    Public Sub ConvClose()
        'スレッドが回っている場合は待ち合わせ
        Do While Interlocked.Add(m_Flag_RunThread, 0) <> 0
            ' Interlocked.Add with zero is an atomic read; the loop yields until ConvGetData's
            ' Finally resets the flag, so the bitmap is never disposed under running workers.
            Threading.Thread.Sleep(0)
        Loop
        If m_PicBox IsNot Nothing Then
            m_PicBox.Dispose()
            m_PicBox = Nothing
        End If
    End Sub

    '------------------------------------------------------------------------
    ' 画像のサイズを取得します。
    '------------------------------------------------------------------------
    Public Function ConvGetSize(ByRef param_plong_Width As Long, _
                                ByRef param_plong_Height As Long) As Long
        If m_PicBox Is Nothing Then
            Return RC_NG_DONTOPEN
        End If

        param_plong_Width = m_PicX
        param_plong_Height = m_PicY

        Return RC_OK
    End Function

    '------------------------------------------------------------------------
    ' 画像のピクセルデータを RGB の順に取得します。
    '------------------------------------------------------------------------
    Public Function ConvGetData(ByRef param_pbyte_DatBuf() As Byte) As Long
        If m_PicBox Is Nothing Then
            Return RC_NG_DONTOPEN
        End If
        ' The buffer is written as tightly packed rows with no padding, so width*height*3 is the
        ' exact size needed.
        If param_pbyte_DatBuf Is Nothing OrElse param_pbyte_DatBuf.LongLength < m_PicX * m_PicY * 3 Then
            Return RC_NG_ERRBUFSIZE
        End If
        ' Atomically sets the flag from 0 to 1; failure means a conversion is already running.
        If Interlocked.CompareExchange(m_Flag_RunThread, 1, 0) <> 0 Then
            Return RC_NG_ERRDONECONV
        End If

        Try
            Try
                m_PicBoxLockRect = New Rectangle(0, 0, CInt(m_PicX), CInt(m_PicY))
                ' Format24bppRgb has GDI+ convert any source format into three bytes per pixel,
                ' stored in blue, green, red order.
                m_PicBoxLockBitmapData = m_PicBox.LockBits(m_PicBoxLockRect, ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
            Catch ex As System.Exception
                Return RC_NG_ERRSRCLOCK
            End Try

            ' The rows are shared out among m_ThreadCount workers, each writing its own rows.
            Dim infos(m_ThreadCount - 1) As P_INFO_CONVTHREAD
            ' Ceiling division gives each worker an even share; for height 5 and 2 workers, rows
            ' is 3, so worker 0 takes rows 0–2 and worker 1 takes rows 3–4 after Math.Min clips
            ' the last range.
            Dim rows As Long = (m_PicY + m_ThreadCount - 1) \ m_ThreadCount
            For i As Integer = 0 To m_ThreadCount - 1
                infos(i).p_ConvThread = New ConvThread(infos(i), m_PicX - 1, m_PicBoxLockBitmapData.Stride, _
                                                       i * rows, Math.Min((i + 1) * rows, m_PicY) - 1, param_pbyte_DatBuf, 0)
                infos(i).p_Thread = New Thread(AddressOf infos(i).p_ConvThread.FuncThread_Conv)
                infos(i).p_Thread.IsBackground = True
                infos(i).p_Thread.Start()
            Next

            ConvGetData = RC_OK
            ' One deadline covers all joins, so the total wait stays near 60 seconds however many
            ' workers there are, and Math.Max keeps the timeout from going negative.
            Dim deadline As Integer = Environment.TickCount + DEF_CONV_THREAD_TIMEOUT
            For i As Integer = 0 To m_ThreadCount - 1
                infos(i).p_ReturnBool = infos(i).p_Thread.Join(Math.Max(0, deadline - Environment.TickCount))
                If Not infos(i).p_ReturnBool Then
                    infos(i).p_Thread.Abort()
                    infos(i).p_Thread.Join()
                    ConvGetData = RC_NG_ERRCONVTIMEOUT
                End If
            Next
            ' The bits are unlocked only after every worker has finished or been aborted, since
            ' the workers read through Scan0.
            m_PicBox.UnlockBits(m_PicBoxLockBitmapData)
        Finally
            Interlocked.Exchange(m_Flag_RunThread, 0)
        End Try
    End Function

    '------------------------------------------------------------------------
    ' 変換スレッドクラス
    '------------------------------------------------------------------------
    Private Class ConvThread
        Private m_info As P_INFO_CONVTHREAD
        Private m_SubPicBox As Bitmap = Nothing

        Public m_PicXMax As Long
        Public m_PicStride As Long
        Public m_PicYMin As Long
        Public m_PicYMax As Long
        Public m_DatBuf As Byte()
        Public m_DatBufBase As Long

        '------------------------------------------------------------------------
        ' 変換スレッドクラスのコンストラクタ
        '------------------------------------------------------------------------
        Public Sub New(ByRef param_info As P_INFO_CONVTHREAD, ByVal param_PicXMax As Long, _
                       ByVal param_PicStride As Long, ByVal param_PicYMin As Long, ByVal param_PicYMax As Long, _
                       ByRef param_DatBuf() As Byte, ByVal param_DatBufBase As Long)
            m_info = param_info
            m_PicXMax = param_PicXMax
            m_PicStride = param_PicStride
            m_PicYMin = param_PicYMin
            m_PicYMax = param_PicYMax
            m_DatBuf = param_DatBuf
            m_DatBufBase = param_DatBufBase
        End Sub

        Public Sub FuncThread_Conv()
            With Me
                Dim lngYidx As Integer = 0
                Dim lngXidx As Integer = 0
                ' The destination offset uses width*3 while the source offset uses Stride, because
                ' GDI+ pads each source row to a multiple of four bytes. For width 5, Stride is 16
                ' and a packed row is 15 bytes, so pixel x=2 of row 1 reads source bytes 22–24 and
                ' writes buffer bytes 21–23.
                For lngY As Integer = CInt(.m_PicYMin) To CInt(.m_PicYMax)
                    lngYidx = CInt(.m_PicStride * lngY)
                    lngXidx = CInt(m_PicBoxLockBitmapData.Width * 3 * lngY + .m_DatBufBase)

                    For lngX As Integer = 0 To CInt(.m_PicXMax)
                        ' The bytes are reversed while copying, so the buffer gets red, green,
                        ' blue from the blue-first source pixel.
                        .m_DatBuf(lngX * 3 + lngXidx) = _
                            Marshal.ReadByte(m_PicBoxLockBitmapData.Scan0, lngX * 3 + 2 + lngYidx)
                        .m_DatBuf(lngX * 3 + 1 + lngXidx) = _
                            Marshal.ReadByte(m_PicBoxLockBitmapData.Scan0, lngX * 3 + 1 + lngYidx)
                        .m_DatBuf(lngX * 3 + 2 + lngXidx) = _
                            Marshal.ReadByte(m_PicBoxLockBitmapData.Scan0, lngX * 3 + lngYidx)
                    Next
                    ' Yields the processor after each row so other threads keep running during a
                    ' long copy.
                    Threading.Thread.Sleep(0)
                Next
            End With
        End Sub

    End Class

#Region "変換スレッド"
    '------------------------------------------------------------------------
    ' 変換スレッド管理情報
    '------------------------------------------------------------------------
    Private Structure P_INFO_CONVTHREAD
        Public p_ConvThread As ConvThread
        Public p_Thread As System.Threading.Thread
        Public p_ReturnCode As Long
        ''' <summary>
        ''' Holds the result of Join; False means that worker timed out and was aborted.
        ''' </summary>
        Public p_ReturnBool As Boolean
    End Structure
#End Region

End Class
