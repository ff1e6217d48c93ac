' Converts the image files in a capture folder into DICOM files, using patient and exam details
' typed into this form. Key presses in the patient ID and kana name boxes build fresh study and
' series UIDs. The convert button lists the capture folder's images and passes each one to
' プロパティセット, which copies the form values into a new F_CrageDicom, runs its Creating_dicom on a
' worker thread and polls a shared running flag until it drops or ten minutes pass. pubStudy_UID,
' pubSeries_UID and pubimageNo are shared by all handlers, and Load must run first to set the UID
' prefix parts and create the folders.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports dcmNET
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Math

Public Class MainForm1

#Region "宣言"

    Private mDIDevKeyEvent As Threading.AutoResetEvent   'キーボードデバイスの状態変更通知用イベント
    Private mDIDevMouseEvent As Threading.AutoResetEvent   'マウスデバイスの状態変更通知用イベント
    Private mEventWaitThread As Threading.Thread        'イベント待ちスレッド
    Private mExitThreadEvent As Threading.AutoResetEvent   'スレッド終了通知用イベント

    Dim jyoi_int(128) As Integer
    Dim jyoi_fl As Integer
    ''' <summary>
    ''' Set once per image as the series UID, a dot and the image number, so series "X.1" with image
    ''' 3 gives "X.1.3".
    ''' </summary>
    Public pubSOPIns_UID As String
    Public pubSeries_UID As String
    Public pubBMP_Size As Integer
    Public pubStudy_UID As String
    Public pubAccNumber As String
    ''' <summary>
    ''' Reset to zero by every key press in PID or pname, by F1 and by Clear; 変換Bt increments it
    ''' before each file, so the first file converted after a reset is image 1.
    ''' </summary>
    Public pubimageNo As Integer = 0
    Public pubimagecnt As Integer = 0

    Private bufDCM() As Byte
    Private lngCnt As Integer
    Private lngCnt2 As Integer

    Public ODBCDNS As String

    Public 施設名 As String
    Public 装置名 As String
    Public localAE As String
    Public Shared convct As Integer

    Public cyap_No As Integer
    Public cyap_ct As Integer
    Public Image_No As Integer

    Public pidw As String
    Public pnamew As String
    Public osi As String
    Public ソフト種別 As String
    Public ソフト枝番 As String
    Public ソフトシリアル As String

    Dim wbhnd As Long
    ''' <summary>
    ''' Output folder for the converter; each file is written here as the source file name plus "_"
    ''' plus the image number plus ".DCM".
    ''' </summary>
    Public dicompath As String
    ''' <summary>
    ''' When this is empty, savename2 is forced to empty before it is handed to the converter;
    ''' otherwise savename2 keeps whatever value it already had.
    ''' </summary>
    Public dicompath2 As String
    Public loadname As String
    Public savename1 As String
    Public savename2 As String
    Public BMPpath As String
    Public backuppath As String
    Public padstr As String
    ''' <summary>
    ''' Total width for left-padding the patient ID when padEnabled is set, using the first
    ''' character of padstr; with 10 and "0", "123" becomes "0000000123".
    ''' </summary>
    Public pad桁 As Integer
    Public webmode As Integer
    Public 自動送信 As Boolean
    Public ppw_PPWUSE As String
    Public ppw_HostName As String
    Public ppw_ImagePath As String

    Public 文字セット As String

    Public MWMID As String
    Public MWMEnabled As Boolean
    Public MWMAE As String
    Public MWMIP As String
    Public MWMport As Integer

    Public padEnabled As Boolean

    Public RS232cCOM As String
    Public RS232cEnabled As Boolean
    Public RS232cct As Integer

    Public cap_CapUSE As String
    Public cap_CapOcxINI As String

    Public add0 As Integer

    ''' <summary>
    ''' One shared generator supplies the random suffix of every study UID built on this form.
    ''' </summary>
    Dim cRandom As New System.Random
#End Region

#Region "delegate"
    Private Delegate Sub LogAddDelegate(ByVal Msg As String)
    Public Delegate Function addoneDelegate(ByVal msg As String) As Integer
#End Region

#Region "日本語 Unicode変換モジュール"
    Private p_buf(1024) As Byte
    Private p_bufc As Integer
    Private p_msglen As Integer
    Private モード As Integer
    Private datalen As Integer
    Private p_strhex As String = ""
    Private p_len As Integer

    Private bモード As Integer

    Dim oEncoder As New System.Text.ASCIIEncoding

    Dim oEnc As System.Text.Encoding = System.Text.Encoding.Default

    Private 監視files As String()

#End Region


    ''' <summary>
    ''' Every keystroke, not only Enter, rebuilds the study and series UIDs and resets the image
    ''' counters, so the UIDs always reflect the last key typed into the ID box.
    ''' </summary>
    Private Sub PID_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles PID.KeyPress
        ' KeyAscii is converted back into KeyChar unchanged below, so typed characters pass
        ' through, and the key is marked handled only when its code is zero.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        pidw = PID.Text
        pnamew = pname.Text
        '-------------------------------------------------------------------------------------
        '検査番号、スタディＩＤ、　パスをつくる。

        pubStudy_UID = osi & "." & ソフト種別 & "." & ソフト枝番 & "." & ソフトシリアル & "." & Now.ToString("yyyyMMddhhmmss") & "." & cRandom.Next(10000, 99999)

        ' The study UID ends in a 14-digit timestamp and a random number from 10000 to 99998,
        ' because the upper bound of Random.Next is exclusive; the series UID is always the study
        ' UID plus ".1".
        pubSeries_UID = pubStudy_UID & ".1"
        pubimageNo = 0
        pubimagecnt = 0
        ' Enter upper-cases the ID and, when padding is on, left-pads it; IDs already at or beyond
        ' pad桁 characters are left unchanged by PadLeft.
        If KeyAscii = 13 Then
            PID.Text = StrConv(PID.Text, vbUpperCase)
            pidw = PID.Text
            Dim strID As String
            メッセージ.Text = ""
            If padEnabled = True Then
                strID = PID.Text
                strID = strID.PadLeft(pad桁, CChar(padstr))
                PID.Text = strID
            End If
            pubimageNo = 0
            pubimagecnt = 0
            PID.Focus()
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same UID rebuild as the ID box, but the timestamp includes milliseconds and the random part
    ''' runs from 10000 to 19998; Enter here only clears the message label.
    ''' </summary>
    Private Sub pname_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles pname.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        pidw = PID.Text
        pnamew = pname.Text
        '-------------------------------------------------------------------------------------
        '検査番号、スタディＩＤ、　パスをつくる。

        pubStudy_UID = osi & "." & ソフト種別 & "." & ソフト枝番 & "." & ソフトシリアル & "." & Now.ToString("yyyyMMddhhmmssfff") & "." & cRandom.Next(10000, 19999)
        pubSeries_UID = pubStudy_UID & ".1"
        pubimageNo = 0
        pubimagecnt = 0


        If KeyAscii = 13 Then
            メッセージ.Text = ""

        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' F1 is seen from any focused control because Load sets KeyPreview; it clears the same fields
    ''' as the Clear button and restores the modality to 装置名.
    ''' </summary>
    Private Sub MainForm1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then
            pidw = ""
            pnamew = ""
            pubimageNo = 0
            pubimagecnt = 0
            pubStudy_UID = ""
            PID.Text = ""
            pname.Text = ""
            漢字氏名.Text = ""
            性別.Text = ""
            生年月日.Text = ""
            Modality.Text = 装置名
            検査番号.Text = ""
            検査記述.Text = ""
            PID.Focus()
            PID.Focus()


        End If
    End Sub


    '------------------------------------------------------------------------------------
    ' 開始
    '------------------------------------------------------------------------------------
    Private Sub MainForm1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        pidw = ""
        pnamew = ""
        KeyPreview = True
        '--------------------------------------------------------------------
        '二重起動チェック
        '--------------------------------------------------------------------

        If (二重起動防止.PrevInstance = False) Then
            '二重起動を防止
        Else    '二重起動の場合、自分自身を終了
            ' A second running instance shows a notice and ends its own process at once.
            MessageBox.Show("既に起動しています")
            End
        End If

        '大きさを保守
        Me.Visible = False
        ' Fixed 1024 x 560 window; the FixedSingle border below stops the user resizing it.
        Me.Width = 1024
        Me.Height = 560

        '固定サイズ
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

        Me.chk現在日時.Checked = True

        localAE = "OT"         'ローカルデバイスAE初期化
        padEnabled = False     '患者ID padding機能初期化
        RS232cEnabled = False  'RS232C有効設定

        BMPpath = "C:\ixrilix\Capture"
        dicompath = "C:\ixrilix\GW_DicomData"

        ' Both folders are created when missing, so the image listing and the converter's output
        ' path do not fail on a fresh machine.
        If System.IO.Directory.Exists(BMPpath) = False Then
            System.IO.Directory.CreateDirectory(BMPpath)
        End If

        If System.IO.Directory.Exists(dicompath) = False Then
            System.IO.Directory.CreateDirectory(dicompath)
        End If

        webmode = 1
        webmode = 0

        ' These four parts form the prefix of every study UID built on this form and also the
        ' implementation class UID.
        osi = "1.2.392.200243"
        ソフト種別 = "200"
        ソフト枝番 = "1"
        ソフトシリアル = "999999999"

        施設名 = ""
        装置名 = "OT"

        Me.Modality.Text = "OT"

        文字セット = "\ISO 2022 IR 13\ISO 2022 IR 87"
        StaticProperties.AET = "VelmeRel"
        StaticProperties.IMPLEMENTATION_VERSION = "VelmeRel_VER_1.0"
        StaticProperties.IMPLEMENTATION_CLASS = osi & "." & ソフト種別 & "." & ソフト枝番 & "." & ソフトシリアル

        StaticProperties.AET = "velmerel"
        ' 64 * 1024 = 65536.
        StaticProperties.MAXIMUN_LENGTH = 64 * 1024


        '-----------------------------------------------------
        ' WebBrowserコントロールの設定
        '-----------------------------------------------------

        WebBrowser1.Navigate(BMPpath)
        ' The two browser controls show the contents of the capture folder and the output folder.
        WebBrowser2.Navigate(dicompath)

        Me.Visible = True
        PID.Focus()
    End Sub
    ''' <summary>
    ''' The two radio buttons set the same sex box, so whichever one is checked decides the value:
    ''' button 1 gives M and button 2 gives F.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If RadioButton1.Checked = True Then
            Me.性別.Text = "M"
        Else
            Me.性別.Text = "F"
        End If
        Me.性別.Focus()
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked = True Then
            Me.性別.Text = "F"
        Else
            Me.性別.Text = "M"
        End If
        Me.性別.Focus()
    End Sub

    ''' <summary>
    ''' Application.Exit followed by End stops the process straight away, without waiting for the
    ''' form to close normally.
    ''' </summary>
    Private Sub btnClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnClose.Click
        System.Windows.Forms.Application.Exit()
        End
    End Sub

    Private Sub btnClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnClear.Click
        pubimageNo = 0
        pubimagecnt = 0
        pidw = ""
        pnamew = ""
        pubStudy_UID = ""
        PID.Text = ""
        pname.Text = ""
        漢字氏名.Text = ""
        性別.Text = ""
        生年月日.Text = ""
        Modality.Text = 装置名
        検査番号.Text = ""
        検査記述.Text = ""
        PID.Focus()
    End Sub

    Private Sub Btn_Exit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Me.Close()


    End Sub


    'フォルダ内の画像ファイルリストを取得
    Private Function GetImageFiles(ByVal folder As String) As String()
        '取得したいファイルの拡張子のリスト
        Dim exs As String() = {".bmp", ".jpg", ".jpeg"}
        ' files stays Nothing when nothing matches, and callers test for that instead of an empty
        ' array.
        Dim files As String()
        Dim cnt As Integer = -1

        For Each file As String In System.IO.Directory.GetFiles(folder)
            For i As Integer = 0 To exs.Length - 1
                '拡張子が一致するか調べる
                If StrComp(System.IO.Path.GetExtension(file), _
                    exs(i), CompareMethod.Text) = 0 Then
                    ' Extensions are compared case-insensitively, so ".BMP" matches; hidden files
                    ' are skipped even when their extension matches.
                    If (GetAttr(file) And _
                        FileAttribute.Hidden) <> _
                        FileAttribute.Hidden Then
                        cnt += 1
                        ' The array grows by one slot for each match; cnt starts at -1, so the
                        ' first match lands at index 0.
                        ReDim Preserve files(cnt)
                        files(cnt) = file
                    End If
                End If
            Next i
        Next file

        'ソートする
        If Not IsNothing(files) Then
            ' Sorting by full path makes the conversion order follow the file names within the
            ' folder.
            Array.Sort(files)
        End If

        Return files
    End Function

    Private Sub 保存先bt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Pu_Frmbrow As New ブラウザ
        Pu_Frmbrow.Show()
    End Sub


    ''' <summary>
    ''' プロパティセット
    ''' </summary>
    Private Function プロパティセット(ByVal orgfile As String) As Boolean

        ' 60000 ms times 10 = 600000 ms, the longest time one file may take.
        Const TimeOut As Integer = 60000 * 10 '１０分
        Dim 検査日付 As Date
        Dim 検査時刻値 As Date

        Dim REQ_ST As Integer
        Dim REQ_ET As Integer

        Dim 年齢 As String

        ' A fresh converter is made for each file and disposed at the end, so no values carry over
        ' from one image to the next.
        Dim Pu_FrmSraps As F_CrageDicom = New F_CrageDicom  ''新規 フォーム作成

        Me.BringToFront()
        Pu_FrmSraps.Text = orgfile

        ' The thread runs Creating_dicom on this instance; every property below must be set before
        ' Start is called.
        Dim REQ_TTH As Threading.Thread = New Threading.Thread(AddressOf Pu_FrmSraps.Creating_dicom)
        Dim CreatingCompleted As Boolean

        Dim ID1 As String
        Dim PSEX1 As String
        Dim birdate1 = New Date
        Dim 検査記1 As String
        Dim Seri_UID As String
        Dim SDate1 As String
        Dim Stime1 As String

        ID1 = Me.PID.Text   ''患者ＩＤ
        PSEX1 = Me.性別.Text
        ' An unparsable birth date leaves birdate1 at the default Date (0001-01-01), which formats
        ' as "00010101" and gives an empty age below.
        If IsDate(Me.生年月日.Text) Then
            birdate1 = Me.生年月日.Text
        End If

        検査記1 = Me.検査記述.Text
        Seri_UID = pubSeries_UID
        ' After Clear or F1 with no key pressed since, the study UID is empty and is built here
        ' instead.
        If pubStudy_UID = "" Then
            pubStudy_UID = osi & "." & ソフト種別 & "." & ソフト枝番 & "." & ソフトシリアル & "." & Now.ToString("yyyyMMddhhmmss") & "." & cRandom.Next(10000, 19999)
        End If
        If pubSeries_UID = "" Then
            pubSeries_UID = pubStudy_UID & ".1"
        End If
        pubSOPIns_UID = pubSeries_UID & "." & pubimageNo

        loadname = orgfile

        Dim fname As String
        fname = System.IO.Path.GetFileNameWithoutExtension(orgfile)
        ' For example, "img.bmp" as image 2 becomes dicompath\img_2.DCM.
        savename1 = dicompath & "\" & fname & "_" & pubimageNo & ".DCM"

        Pu_FrmSraps.SaveName1p = savename1
        If dicompath2 = "" Then
            savename2 = ""
        End If
        Pu_FrmSraps.SaveName2p = savename2

        Pu_FrmSraps.LoadNamep = orgfile

        ' When the current-date box is unchecked, the exam date and time come from the controls.
        If chk現在日時.Checked = True Then
            検査日付 = Now
            検査時刻値 = Now
        Else
            ' If reading either control fails, L0 or L1 puts the current date or time into it and
            ' Resume retries the same statement.
            On Error GoTo L0

            検査日付 = 検査日.Value
            On Error GoTo L1
            検査時刻値 = CDate(検査時刻.Text)
            On Error GoTo 0

        End If


        SDate1 = 検査日付.ToString("yyyyMMdd")
        Stime1 = 検査時刻値.ToString("HHmmss")


        Dim Ag = birdate1.ToString("yyyyMMdd")

        ' "00010101" is the default-date value, meaning no birth date was entered.
        If Ag = "00010101" Then
            年齢 = ""
        Else
            年齢 = 変換関係.Nenrei(birdate1) & "Y"
        End If


        Pu_FrmSraps.文字セットp = 文字セット
        Pu_FrmSraps.SOPIns_UIDp = pubSOPIns_UID
        Pu_FrmSraps.検査日p = SDate1
        Pu_FrmSraps.検査時刻p = Stime1
        Pu_FrmSraps.検査装置p = 装置名
        Pu_FrmSraps.施設名p = 施設名
        Pu_FrmSraps.検査番号p = Me.検査番号.Text
        Pu_FrmSraps.検査記述p = 検査記1
        Pu_FrmSraps.PNAMEp = pname.Text
        Pu_FrmSraps.PKNAMEp = 漢字氏名.Text
        Pu_FrmSraps.PIDp = ID1
        Pu_FrmSraps.Pbirthdayp = Ag
        Pu_FrmSraps.PSEXp = PSEX1
        Pu_FrmSraps.AGEp = 年齢
        Pu_FrmSraps.Study_UIDp = pubStudy_UID
        Pu_FrmSraps.Series_UIDp = Seri_UID
        Pu_FrmSraps.imageNop = pubimageNo 'イメージ番号を記憶
        ' The flag is set atomically before the thread starts; the wait loop below runs while it
        ' stays above zero.
        System.Threading.Interlocked.Exchange(Pu_FrmSraps.m_Flag_Running, 1)
        CreatingCompleted = False


        REQ_TTH.Start()
        REQ_ST = Environment.TickCount
        REQ_ET = REQ_ST
        '-------------------------------------------------------------------
        ' DICOM作成スレッドの完了待ち
        '-------------------------------------------------------------------
        While System.Threading.Interlocked.Add(Pu_FrmSraps.m_Flag_Running, 0) > 0 And REQ_ET - REQ_ST < TimeOut 'Timeout(最大１０分）
            ' Sleeping 1 ms and pumping messages keeps the form responsive while the loop polls
            ' the flag; Interlocked.Add with 0 is an atomic read.
            System.Threading.Thread.Sleep(1)
            My.Application.DoEvents()
            REQ_ET = Environment.TickCount
            ' Environment.TickCount wraps to a negative value after about 24.9 days of uptime;
            ' resetting the start value keeps the elapsed time from going negative, though the
            ' count then restarts.
            If REQ_ST > REQ_ET Then REQ_ST = REQ_ET
        End While


        ' The thread gets 50 ms more to finish; Join returns False if it is still running, and it
        ' is then aborted.
        CreatingCompleted = REQ_TTH.Join(50)

        If CreatingCompleted = False Then
            REQ_TTH.Abort()
        End If

        Pu_FrmSraps.Dispose()


        ' Normal exit point, returning True; the labels below are reached only through the On
        ' Error handlers.
        Return True

' Puts today's date into the date control; Resume then retries reading 検査日.Value.
L0:
        検査日.Text = Now.ToString("yyyy/MM/dd")
        Resume
' Puts the current time as HHmmss into the time box; Resume then retries the CDate conversion.
L1:
        Me.検査時刻.Text = Now.ToString("HHmmss")
        Resume

    End Function

    ''' <summary>
    ''' The chosen modality becomes 装置名, which is passed to the converter and restored by Clear and
    ''' F1.
    ''' </summary>
    Private Sub Modality_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Modality.SelectedIndexChanged
        装置名 = Modality.Text
    End Sub
    ''' <summary>
    ''' Conversion needs both a patient ID and a kana name; if either is missing, a message is shown
    ''' and nothing is converted.
    ''' </summary>
    Private Sub 変換Bt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 変換Bt.Click
        '▼入力チェック
        If PID.Text.Length = 0 Then
            メッセージ.Text = "ID未入力"
            MsgBox("患者IDが入力されていません")
            Return
        End If
        If pname.Text.Length = 0 Then
            メッセージ.Text = "カナ未入力"
            MsgBox("患者カナが入力されていません")
            Return
        End If


        '▲
        '対象のイメージファイル情報を取得


        Dim srcfiles As String()
        Dim i As Integer

        ' Nothing means no visible .bmp, .jpg or .jpeg files, and the handler then exits without
        ' the finished message.
        srcfiles = GetImageFiles(BMPpath)

        If IsNothing(srcfiles) Then
            Exit Sub
        End If


        '変換作業
        For i = 0 To srcfiles.Length - 1
            ' pubimageNo is not reset between clicks, so three files give images 1, 2 and 3, and a
            ' second click with no key press in between continues at 4.
            pubimageNo += 1
            pubimagecnt = 0
            プロパティセット(srcfiles(i))
        Next i
        MsgBox("変換終了しました")
    End Sub


    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://ixrilix.example")
    End Sub
End Class
