' Runs DICOM C-FIND queries as a client over one TCP connection and one association. Each network
' step runs on a background thread while the calling thread watches it with a timeout. Callers go
' TcpOpen, AssociateOpen, any number of Find calls, then AssociateClose and TcpClose, and each
' step checks the state the previous one left, returning an RC_NG_ code when called out of order.
' A blocking step copies its inputs into a Shared info structure, starts a FuncThread_ routine
' that reads them and writes back a return code, then polls the child's running flag until it
' clears or the critical timeout expires; on expiry the child thread is aborted. FindCancel is the
' only command member that skips the gate; it only raises a flag that the Find thread polls
' between responses.
Option Strict On
Imports dcmNET
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' All session state below is Shared, so every instance drives one connection, one association and
''' one search. Each public call takes a gate (m_pFlag_Command_Running) first, so only one command
''' runs at a time.
''' </summary>
Public Class dntMwmScu
#Region "Enum&CONST"
    'SCU共通処理の返り値。OKの場合には、 "戻り値=OK"
    Public ReadOnly RC_OK As Long = 0
    ''' <summary>
    ''' Returned at once by TcpOpen, AssociateOpen and Find when another command already holds the
    ''' gate; TcpClose and AssociateClose never return it because they wait for the gate instead.
    ''' </summary>
    Public ReadOnly RC_NG_DONECOMMANDED As Long = -1001
    'TcpOpen中の返り値
    Public ReadOnly RC_NG_TCPCONNECTED As Long = -1011
    ''' <summary>
    ''' Returned by AssociateOpen and Find both when no TcpClient exists and when the existing one
    ''' reports Connected = False.
    ''' </summary>
    Public ReadOnly RC_NG_TCPNOCONNECTED As Long = -1012
    'AssociateOpen,CloseAbort中の返り値
    Public ReadOnly RC_NG_ASSOCIATECONNECTED As Long = -1013
    ''' <summary>
    ''' AssociateOpen refuses with RC_NG_ASSOCIATECONNECTED while an association object is held, and
    ''' Find refuses with RC_NG_ASSOCIATENOCONNECTED while none is held.
    ''' </summary>
    Public ReadOnly RC_NG_ASSOCIATENOCONNECTED As Long = -1014
    ''' <summary>
    ''' TcpClient.Connect threw; by the time this is returned, TcpOpen has already closed and
    ''' dropped the client.
    ''' </summary>
    Public ReadOnly RC_NG_TCPCONNECT As Long = -1020
    ''' <summary>
    ''' Returned by AssociateOpen when the association thread or its own setup threw; the exception
    ''' text is kept in LastCatchMessage.
    ''' </summary>
    Public ReadOnly RC_NG_ASSOCIATE As Long = -1030
    ''' <summary>
    ''' The *_CRITICAL codes mean the watchdog limit was reached while the child thread was still
    ''' running, and that thread was aborted; AssociateOpen and Find return theirs, while
    ''' AssociateClose returns nothing.
    ''' </summary>
    Public ReadOnly RC_NG_ASSOCIATE_CRITICAL As Long = -1031
    ''' <summary>
    ''' The *_WRITE_RQ and *_READ_RSP codes are set by the thread bodies when the watchdog flag was
    ''' raised while WriteRQ or ReadRPS was blocked. The thread bodies write them as numeric
    ''' literals, so any change to a value here must be repeated there.
    ''' </summary>
    Public ReadOnly RC_NG_ASSOCIATE_WRITE_RQ As Long = -1032
    Public ReadOnly RC_NG_ASSOCIATE_READ_RSP As Long = -1033
    ''' <summary>
    ''' Release and abort codes end up only in m_pInfoRelease.m_ReturnCode and
    ''' m_pInfoAbort.m_ReturnCode, because AssociateClose is a Sub.
    ''' </summary>
    Public ReadOnly RC_NG_RELEASE As Long = -1040
    Public ReadOnly RC_NG_RELEASE_CRITICAL As Long = -1041
    Public ReadOnly RC_NG_RELEASE_WRITE_RQ As Long = -1042
    Public ReadOnly RC_NG_RELEASE_READ_RSP As Long = -1043
    Public ReadOnly RC_NG_ABORT As Long = -1050
    Public ReadOnly RC_NG_ABORT_CRITICAL As Long = -1051
    Public ReadOnly RC_NG_ABORT_WRITE_RQ As Long = -1052
    ''' <summary>
    ''' The Find thread also sets RC_NG_FIND when a response carries a status that is neither final
    ''' nor pending. A Find result of zero or more is a count of kept matches, not one of these
    ''' codes.
    ''' </summary>
    Public ReadOnly RC_NG_FIND As Long = -1060
    Public ReadOnly RC_NG_FIND_CRITICAL As Long = -1061
    Public ReadOnly RC_NG_FIND_WRITE_RQ As Long = -1062
    Public ReadOnly RC_NG_FIND_READ_RSP As Long = -1063
    ''' <summary>
    ''' The three PARAM codes are checked in this order, before any connection state: a null key
    ''' set, LimitCount below 1, OffsetCount below 0.
    ''' </summary>
    Public ReadOnly RC_NG_FIND_PARAM_KEYNULL As Long = -1064
    Public ReadOnly RC_NG_FIND_PARAM_LIMIT As Long = -1065
    Public ReadOnly RC_NG_FIND_PARAM_OFFSET As Long = -1066


#End Region
#Region "Const"
    ''' <summary>
    ''' Sleep in milliseconds between the watchdog's checks of a child thread; with the 60-second
    ''' default, a blocked call is caught after about 1200 checks.
    ''' </summary>
    Public Const DEF_CRITICAL_INTERVALTIME As Integer = 50
#End Region
#Region "Public Property"
    '重要処理のタイムアウト 秒数
    '複数トランザクション時には 余裕を見て1トランザクションごと規定時間*1.5以上の値で設定すること
    Public Critical_Timeout As Integer = 60
    'TcpOpen時の接続パラメータ（これらが変更された時は 既にコネクション（＝TCPコネクションもAssociateも））をCloseする必要がある）
    'TcpOpen未実行での変更はなんら問題なし
    Public Remote_IP_Address As String = "127.0.0.1"
    ''' <summary>
    ''' Service_Port, the two timeouts and the buffer sizes are read only by TcpOpen, which
    ''' multiplies the timeouts (seconds) by 1000 for TcpClient. Critical_Timeout is also copied
    ''' only there, so until then the watchdog uses the 60000 ms set by New.
    ''' </summary>
    Public Service_Port As Integer = 104
    Public Send_Timeout As Integer = 30
    Public Receive_Timeout As Integer = 30
    Public Send_BufferSize As Integer = 65536
    Public Receive_BufferSize As Integer = 131072
    'AssociateOpen時の接続パラメータ
    Public App_Ctx_Name As String = "1.2.840.10008.3.1.1.1"
    Public Impl_Class_UID As String = StaticProperties.IMPLEMENTATION_CLASS
    Public Impl_Ver_Name As String = StaticProperties.IMPLEMENTATION_VERSION
    ''' <summary>
    ''' When True, AssociateOpen proposes a second presentation context under the verification UID,
    ''' with the same three transfer syntaxes.
    ''' </summary>
    Public Enable_Verification As Boolean = True    'Verificationサービスをサポートする場合はTrue
    Public Max_PDU_Length As Integer = 65536
    'AssociateOpenパラメータ（用途 外部入力時に採取）
    Public Called_AE_Title As String = "SCPAETitle"
    Public Calling_AE_Title As String = "SCUAETitle"

    ''' <summary>
    ''' Exception text last caught by any command or thread body. Each new exception overwrites it
    ''' and only New clears it, so it can describe an earlier failure than the latest return code.
    ''' </summary>
    Public ReadOnly Property LastCatchMessage As Object
        Get
            LastCatchMessage = m_Active_LastCatchMessage
        End Get
    End Property
#End Region
#Region "Thread variable"
    ''' <summary>
    ''' Connection-wide state shared by all commands: the client and association objects, the thread
    ''' running the current step, the command gate, and the watchdog's flag, limit and elapsed
    ''' counter. Its Integer members go through Interlocked because the calling thread and the child
    ''' thread both read and write them.
    ''' </summary>
    Private Structure P_INFOMASTER
        Public m_TcpClient As TcpClient
        Public m_A_Associate As A_Associate
        Public m_hThread_Associate As Thread    'Assocates用のスレッド
        Public m_hThread_Release As Thread      'Release用のスレッド
        Public m_hThread_Abort As Thread        'Aburt用のスレッド
        Public m_hThread_Find As Thread         'Find用のスレッド
        ''' <summary>
        ''' Gate counter: a command proceeds only when its Interlocked.Add of 1 returns 1, and every
        ''' path adds -1 on the way out.
        ''' </summary>
        Public m_pFlag_Command_Running As Integer   'コマンド実行中フラグ
        ''' <summary>
        ''' The watchdog sets this nonzero when the elapsed count reaches the limit. Each thread
        ''' body clears it before each network call and tests it after; a nonzero reading ends that
        ''' step.
        ''' </summary>
        Public m_pFlag_CriticalTimeout As Integer   'クリティカルタイムアウト後
        ''' <summary>
        ''' Limit in milliseconds; the Count below sums the measured sleep time and is reset to 0
        ''' before each child thread starts.
        ''' </summary>
        Public m_Val_Critical_Timeout As Integer
        Public m_Val_Critical_Timeout_Count As Integer
    End Structure
    'メンバ変数等定義体
    Private Shared m_pInfoMaster As P_INFOMASTER = Nothing

    ''' <summary>
    ''' Each per-step structure carries a running flag, set to 1 by the caller before Start and
    ''' cleared by the thread on every exit, and the code the thread leaves for the caller to
    ''' return.
    ''' </summary>
    Private Structure P_INFO_ASSOCIATE
        Public m_pFlag_Thread_ChildRunning As Integer   'スレッド動作中フラグ
        Public m_ReturnCode As Long
        Public m_Called_AE_Title As String
        Public m_Calling_AE_Title As String
        ''' <summary>
        ''' Keys are abstract-syntax UIDs and values are the transfer-syntax UID arrays offered for
        ''' them; rebuilt at each AssociateOpen.
        ''' </summary>
        Public m_PresCtxHash As Hashtable
    End Structure
    'メンバ変数等定義体
    Private Shared m_pInfoAssociate As P_INFO_ASSOCIATE = Nothing

    Private Structure P_INFO_RELEASE
        Public m_pFlag_Thread_ChildRunning As Integer   'スレッド動作中フラグ
        Public m_ReturnCode As Long
        Public m_A_Release As A_Release
    End Structure
    'メンバ変数等定義体
    Private Shared m_pInfoRelease As P_INFO_RELEASE = Nothing

    Private Structure P_INFO_ABORT
        Public m_pFlag_Thread_ChildRunning As Integer   'スレッド動作中フラグ
        Public m_ReturnCode As Long
        Public m_A_Abort As A_Abort
    End Structure
    'メンバ変数等定義体
    Private Shared m_pInfoAbort As P_INFO_ABORT = Nothing

    Private Structure P_INFO_FIND
        Public m_pFlag_Thread_ChildRunning As Integer   'スレッド動作中フラグ
        ''' <summary>
        ''' FindCancel raises this from any thread, and Find clears it before each search.
        ''' </summary>
        Public m_pFlag_Cancel As Integer        'Cancel中フラグ
        ''' <summary>
        ''' Set to 1 when the response loop ends on a final status, a null response or an error
        ''' status. It stays 0 when the loop stops on the limit or a cancel, which lets the code
        ''' after the loop read off the remaining responses.
        ''' </summary>
        Public m_pFlag_Loop As Integer
        Public m_ReturnCode As Long
        ''' <summary>
        ''' Index in m_FindRspDicomsets that the next response is written to.
        ''' </summary>
        Public m_FindDicomsetNum As Integer
        ''' <summary>
        ''' Counts matches kept after the offset; m_FindDicomsetsAllCount below counts every pending
        ''' match, skipped or kept.
        ''' </summary>
        Public m_FindDicomsetsCount As Integer
        Public m_FindDicomsetsAllCount As Integer
        Public m_C_Find As C_Find
        Public m_FindDicomset As DicomSet
        ''' <summary>
        ''' Lower bound of the caller's array, so kept matches fill it from its first element
        ''' whatever its base.
        ''' </summary>
        Public m_FindDicomsetsBase As Integer
        ''' <summary>
        ''' Matches to keep before cancelling: LimitCount, cut to the caller's array length when an
        ''' array is given.
        ''' </summary>
        Public m_FindDicomsetsMaxCount As Integer
        ''' <summary>
        ''' OffsetCount: how many pending matches are read and thrown away before any is counted.
        ''' </summary>
        Public m_FindDicomsetsSkipCount As Integer
        ''' <summary>
        ''' True only when the caller passed an array; otherwise every response goes to index 0 of
        ''' prv_DummyDataset and only the count is returned.
        ''' </summary>
        Public m_Flag_FindRspDicomsets As Boolean
        Public m_FindRspDicomsets() As DicomSet
    End Structure
    'メンバ変数等定義体
    Private Shared m_pInfoFind As P_INFO_FIND = Nothing
    ''' <summary>
    ''' One-element array (index 0 only) used as the response target when Find gets no array.
    ''' </summary>
    Private Shared prv_DummyDataset(0) As DicomSet
    Private Shared m_Active_LastCatchMessage As String = ""
#End Region

    ''' <summary>
    ''' Resets every Shared structure and the public fields to their defaults, so a new instance
    ''' also drops the references an earlier one held. The watchdog limit starts at 60000 ms here
    ''' and is replaced at TcpOpen.
    ''' </summary>
    Public Sub New()
        m_pInfoMaster = Nothing
        m_pInfoMaster.m_TcpClient = Nothing
        m_pInfoMaster.m_A_Associate = Nothing
        Interlocked.Exchange(m_pInfoMaster.m_pFlag_Command_Running, 0)
        Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
        Interlocked.Exchange(m_pInfoMaster.m_Val_Critical_Timeout, 60000)
        Interlocked.Exchange(m_pInfoMaster.m_Val_Critical_Timeout_Count, 0)
        m_pInfoMaster.m_hThread_Associate = Nothing
        m_pInfoMaster.m_hThread_Release = Nothing
        m_pInfoMaster.m_hThread_Abort = Nothing
        m_pInfoMaster.m_hThread_Find = Nothing
        m_pInfoAssociate = Nothing
        Interlocked.Exchange(m_pInfoAssociate.m_pFlag_Thread_ChildRunning, 0)
        m_pInfoAssociate.m_ReturnCode = 0
        m_pInfoAssociate.m_Called_AE_Title = ""
        m_pInfoAssociate.m_Calling_AE_Title = ""
        ' The hashtable is made once here; afterwards AssociateOpen only clears and refills it.
        m_pInfoAssociate.m_PresCtxHash = New Hashtable
        m_pInfoRelease = Nothing
        Interlocked.Exchange(m_pInfoRelease.m_pFlag_Thread_ChildRunning, 0)
        m_pInfoRelease.m_ReturnCode = 0
        m_pInfoRelease.m_A_Release = Nothing
        m_pInfoAbort = Nothing
        Interlocked.Exchange(m_pInfoAbort.m_pFlag_Thread_ChildRunning, 0)
        m_pInfoAbort.m_ReturnCode = 0
        m_pInfoAbort.m_A_Abort = Nothing
        m_pInfoFind = Nothing
        Interlocked.Exchange(m_pInfoFind.m_pFlag_Thread_ChildRunning, 0)
        Interlocked.Exchange(m_pInfoFind.m_pFlag_Cancel, 0)
        Interlocked.Exchange(m_pInfoFind.m_pFlag_Loop, 0)
        m_pInfoFind.m_ReturnCode = 0
        m_pInfoFind.m_FindDicomsetsCount = 0
        m_pInfoFind.m_FindDicomsetsAllCount = 0
        m_pInfoFind.m_C_Find = Nothing
        m_pInfoFind.m_FindDicomset = Nothing
        m_pInfoFind.m_FindDicomsetsBase = 0
        m_pInfoFind.m_FindDicomsetsMaxCount = 0
        m_pInfoFind.m_FindDicomsetsSkipCount = 0
        m_pInfoFind.m_Flag_FindRspDicomsets = False
        m_pInfoFind.m_FindRspDicomsets = Nothing
        m_Active_LastCatchMessage = ""
        Critical_Timeout = 60
        Remote_IP_Address = "127.0.0.1"
        Service_Port = 104
        Send_Timeout = 30
        Receive_Timeout = 30
        Send_BufferSize = 65536
        Receive_BufferSize = 131072
        Impl_Class_UID = StaticProperties.IMPLEMENTATION_CLASS
        Impl_Ver_Name = StaticProperties.IMPLEMENTATION_VERSION
        Enable_Verification = True
        Called_AE_Title = "SCPAETitle"
        Calling_AE_Title = "SCUAETitle"
    End Sub

#Region "Thread Function"
    '-------------------------------------------------------------
    'Associate用スレッドの本体部分（定型化）
    '-------------------------------------------------------------
    Private Shared Sub FuncThread_Associate()
        ' Body of the association thread: builds the A_Associate from the titles and contexts
        ' AssociateOpen copied, sends the request and reads the reply. Its results go only into
        ' m_pInfoAssociate.m_ReturnCode and m_pInfoMaster.m_A_Associate, which AssociateOpen reads
        ' once the running flag drops.
        Try
            Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
            ' Stored straight into the shared slot, so AssociateOpen can drop it if the return
            ' code ends up non-zero.
            m_pInfoMaster.m_A_Associate = New A_Associate(m_pInfoMaster.m_TcpClient, m_pInfoAssociate.m_Calling_AE_Title, m_pInfoAssociate.m_Called_AE_Title, m_pInfoAssociate.m_PresCtxHash, Nothing)
            Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
            ' Clearing the flag just before the blocking call and reading it just after ties a
            ' watchdog expiry to this call; a nonzero value gives -1032, RC_NG_ASSOCIATE_WRITE_RQ.
            m_pInfoMaster.m_A_Associate.WriteRQ()
            If Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) <> 0 Then
                'スレッド処理が何事もなくEnd
                Interlocked.Exchange(m_pInfoAssociate.m_ReturnCode, -1032)
                Exit Try
            End If
            Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
            ' The reply is read the same way; an expiry during it gives -1033, and AssociateOpen
            ' then drops the A_Associate because the code is non-zero.
            m_pInfoMaster.m_A_Associate.ReadRPS()
            If Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) <> 0 Then
                'スレッド処理が何事もなくEnd
                Interlocked.Exchange(m_pInfoAssociate.m_ReturnCode, -1033)
                Exit Try
            End If
        Catch ex As Exception
            'スレッド処理がexで終了
            m_Active_LastCatchMessage = ex.Message
            ' Any exception while building, writing or reading yields -1030, RC_NG_ASSOCIATE, and
            ' falls through to the shared exit below.
            Interlocked.Exchange(m_pInfoAssociate.m_ReturnCode, -1030)
            Interlocked.Exchange(m_pInfoAssociate.m_pFlag_Thread_ChildRunning, 0)
        End Try
        'スレッドルーチンの通常派生出口
        Interlocked.Exchange(m_pInfoAssociate.m_pFlag_Thread_ChildRunning, 0)
    End Sub
    '-------------------------------------------------------------
    'Release用スレッドの本体部分（定型化）
    '-------------------------------------------------------------
    Private Shared Sub FuncThread_Release()
        ' Same shape as the association thread, but wraps the current A_Associate in an A_Release.
        ' The outcome stays in m_pInfoRelease.m_ReturnCode (-1042 write, -1043 read, -1040
        ' exception), because AssociateClose does not return it.
        Try
            Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
            m_pInfoRelease.m_A_Release = New A_Release(m_pInfoMaster.m_A_Associate)
            Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
            m_pInfoRelease.m_A_Release.WriteRQ()
            If Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) <> 0 Then
                'スレッド処理が何事もなくEnd
                Interlocked.Exchange(m_pInfoRelease.m_ReturnCode, -1042)
                Exit Try
            End If
            Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
            ' Reading the reply makes a release wait for the peer; the abort thread below only
            ' writes.
            m_pInfoRelease.m_A_Release.ReadRPS()
            If Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) <> 0 Then
                'スレッド処理が何事もなくEnd
                Interlocked.Exchange(m_pInfoRelease.m_ReturnCode, -1043)
                Exit Try
            End If
        Catch ex As Exception
            'スレッド処理がexで終了
            m_Active_LastCatchMessage = ex.Message
            Interlocked.Exchange(m_pInfoRelease.m_ReturnCode, -1040)
            Interlocked.Exchange(m_pInfoRelease.m_pFlag_Thread_ChildRunning, 0)
        End Try
        'スレッドルーチンの通常派生出口
        Interlocked.Exchange(m_pInfoRelease.m_pFlag_Thread_ChildRunning, 0)
    End Sub

    '-------------------------------------------------------------
    'Abort用スレッドの本体部分（定型化）
    '-------------------------------------------------------------
    Private Shared Sub FuncThread_Abort()
        ' Sends A_Abort's request once and reads nothing back, so it finishes as soon as the write
        ' returns: -1052 on watchdog expiry, -1050 on exception.
        Try
            Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
            m_pInfoAbort.m_A_Abort = New A_Abort(m_pInfoMaster.m_A_Associate)
            Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
            m_pInfoAbort.m_A_Abort.WriteRQ()
            If Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) <> 0 Then
                'スレッド処理が何事もなくEnd
                Interlocked.Exchange(m_pInfoAbort.m_ReturnCode, -1052)
                Exit Try
            End If
        Catch ex As Exception
            'スレッド処理がexで終了
            m_Active_LastCatchMessage = ex.Message
            Interlocked.Exchange(m_pInfoAbort.m_ReturnCode, -1050)
            Interlocked.Exchange(m_pInfoAbort.m_pFlag_Thread_ChildRunning, 0)
        End Try
        'スレッドルーチンの通常派生出口
        Interlocked.Exchange(m_pInfoAbort.m_pFlag_Thread_ChildRunning, 0)
    End Sub

    '-------------------------------------------------------------
    'Find用スレッドの本体部分（定型化）
    '-------------------------------------------------------------
    Private Shared Sub FuncThread_Find()
        ' Body of the Find thread: sends one C-FIND request with Find's key set, then reads
        ' responses one at a time into the slot picked from the offset and count. It stops on a
        ' final status, an error status, the limit, a cancel or a watchdog expiry, and leaves the
        ' kept count or a negative code in m_pInfoFind.m_ReturnCode.
        Try
            ' Counts start at zero on each run; Find already reset the return code to 0 before
            ' Start.
            m_pInfoFind.m_FindDicomsetsCount = 0
            m_pInfoFind.m_FindDicomsetsAllCount = 0
            Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
            m_pInfoFind.m_C_Find = New C_Find(m_pInfoMaster.m_A_Associate)
            Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
            ' The request names the same UID that AssociateOpen always proposes, and the context
            ' ID is looked up for it on the accepted association.
            m_pInfoFind.m_C_Find.AffectedSOPClassUID = "1.2.840.10008.5.1.4.31"
            m_pInfoFind.m_C_Find.PresContextID = m_pInfoMaster.m_A_Associate.GetPresentationContextID("1.2.840.10008.5.1.4.31")
            Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
            ' An expiry during the request write gives -1062, RC_NG_FIND_WRITE_RQ, and skips the
            ' cancel and drain code below.
            m_pInfoFind.m_C_Find.WriteRQ(m_pInfoFind.m_FindDicomset)
            If Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) <> 0 Then
                'スレッド処理が何事もなくEnd
                Interlocked.Exchange(m_pInfoFind.m_ReturnCode, -1062)
                Exit Try
            End If
            Interlocked.Exchange(m_pInfoFind.m_pFlag_Loop, 0)
            ' Runs until a branch below sets m_pFlag_Loop or exits, FindCancel raises
            ' m_pFlag_Cancel, or the watchdog flag is set. The cancel flag is seen only here,
            ' between responses, so a cancel waits for the current ReadRPS to return.
            While Interlocked.Add(m_pInfoFind.m_pFlag_Loop, 0) = 0 And _
                  Interlocked.Add(m_pInfoFind.m_pFlag_Cancel, 0) = 0 And _
                  Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) = 0
                ' Clearing the flag at the top of each pass means only an expiry during this
                ' pass's ReadRPS is acted on below.
                Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
                If m_pInfoFind.m_Flag_FindRspDicomsets Then
                    ' Slot choice with OffsetCount 2 and an array based at 0: the first two
                    ' pending matches see AllCount 0 and 1, fail 2 <= AllCount and go to slot 0.
                    ' The third sees AllCount 2, passes, and goes to slot Count + Base = 0,
                    ' overwriting the skipped ones.
                    If m_pInfoFind.m_FindDicomsetsSkipCount <= m_pInfoFind.m_FindDicomsetsAllCount Then
                        m_pInfoFind.m_FindDicomsetNum = m_pInfoFind.m_FindDicomsetsCount + m_pInfoFind.m_FindDicomsetsBase
                    Else
                        '現時点では SkipCountヒットの瞬間までは いかに大量結果であっても取得し、捨てることにする
                        m_pInfoFind.m_FindDicomsetNum = 0
                    End If
                Else
                    ' Without a caller array, all responses share index 0 of prv_DummyDataset.
                    m_pInfoFind.m_FindDicomsetNum = 0
                End If
                ' The response is stored before its status is checked, so a final or error
                ' response takes the slot after the last kept match, past the returned count.
                m_pInfoFind.m_FindRspDicomsets(m_pInfoFind.m_FindDicomsetNum) = m_pInfoFind.m_C_Find.ReadRPS()
                ' -1063, RC_NG_FIND_READ_RSP, when the watchdog fired during the read.
                If Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) <> 0 Then
                    'スレッド処理が何事もなくEnd
                    Interlocked.Exchange(m_pInfoFind.m_ReturnCode, -1063)
                    Exit Try
                End If
                ' A null response and statuses 0 and &HFE00 end the search normally: the count so
                ' far becomes the result, and m_pFlag_Loop = 1 skips the drain.
                If m_pInfoFind.m_FindRspDicomsets(m_pInfoFind.m_FindDicomsetNum) Is Nothing Then
                    'Noneデータが返された
                    Interlocked.Exchange(m_pInfoFind.m_ReturnCode, m_pInfoFind.m_FindDicomsetsCount)
                    Interlocked.Exchange(m_pInfoFind.m_pFlag_Loop, 1)
                    Exit While
                ElseIf m_pInfoFind.m_C_Find.Status = 0 Or m_pInfoFind.m_C_Find.Status = &HFE00 Then
                    'Noneデータが返された
                    Interlocked.Exchange(m_pInfoFind.m_ReturnCode, m_pInfoFind.m_FindDicomsetsCount)
                    Interlocked.Exchange(m_pInfoFind.m_pFlag_Loop, 1)
                    Exit While
                ElseIf Not (m_pInfoFind.m_C_Find.Status = &HFF00) And Not (m_pInfoFind.m_C_Find.Status = &HFF01) Then
                    Interlocked.Exchange(m_pInfoFind.m_ReturnCode, -1060)
                    Interlocked.Exchange(m_pInfoFind.m_pFlag_Loop, 1)
                    Exit While
                Else
                    ' Only matches past the offset are counted. The test uses AllCount before its
                    ' increment, which keeps it in step with the slot test above.
                    If m_pInfoFind.m_FindDicomsetsSkipCount <= m_pInfoFind.m_FindDicomsetsAllCount Then
                        m_pInfoFind.m_FindDicomsetsCount += 1
                    End If
                    m_pInfoFind.m_FindDicomsetsAllCount += 1
                    ' On reaching the limit, a cancel request is sent and matching stops. The
                    ' responses still on the wire are read below.
                    If m_pInfoFind.m_FindDicomsetsCount >= m_pInfoFind.m_FindDicomsetsMaxCount Then
                        'Aburtするので、m_FindDicomsetsCountは 有効...
                        m_pInfoFind.m_C_Find.WriteCancelRQ()
                        ' Limit example: LimitCount 3 with a 10-element array sets MaxCount 3, so
                        ' the third kept match sends the cancel and the result is 3. m_pFlag_Loop
                        ' stays 0, so the drain below runs.
                        Interlocked.Exchange(m_pInfoFind.m_ReturnCode, m_pInfoFind.m_FindDicomsetsCount)
                        Exit While
                    End If
                End If
            End While
            ' A stop caused by FindCancel sends the cancel request here; the result stays at the 0
            ' Find set before starting, whatever was stored.
            If Interlocked.Add(m_pInfoFind.m_pFlag_Loop, 0) = 0 And Interlocked.Add(m_pInfoFind.m_pFlag_Cancel, 0) <> 0 Then
                'Aburtする場合には、Abortする前にCancelを送らなくてはならないことから...
                '全ての受信応答DCMセットを使い切った場合以外には、CancelすべきRSPは きっと戻ってくるはず...
                '本来なら すべて使い切った時に（Abortの結果としての）CancelすべきRSPは きっと戻ってくるはず...
                m_pInfoFind.m_C_Find.WriteCancelRQ()
            End If
            ' After a cancel request, the responses up to the final one are read and dropped, so
            ' that the next Find does not take them as its own.
            If Interlocked.Add(m_pInfoFind.m_pFlag_Loop, 0) = 0 And Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) = 0 Then
                ' Keeps reading while the status is pending and stops at the first other status.
                ' It runs after both the limit and the cancel stops, but not after a watchdog
                ' expiry.
                Do
                    m_pInfoFind.m_C_Find.ReadRPS()
                Loop While m_pInfoFind.m_C_Find.Status = &HFF00 Or m_pInfoFind.m_C_Find.Status = &HFF01
            End If
        Catch ex As Exception
            'スレッド処理がexで終了
            m_Active_LastCatchMessage = ex.Message
            ' -1060, RC_NG_FIND, on any exception; the thread still exits normally, so Find
            ' returns this value rather than a CRITICAL code.
            Interlocked.Exchange(m_pInfoFind.m_ReturnCode, -1060)
            Interlocked.Exchange(m_pInfoFind.m_pFlag_Thread_ChildRunning, 0)
        End Try
        'スレッドルーチンの通常派生出口
        Interlocked.Exchange(m_pInfoFind.m_pFlag_Thread_ChildRunning, 0)
    End Sub
#End Region
#Region "MainThread Function"

    ''' <summary>
    ''' Creates and connects the TcpClient with the current buffer sizes and timeouts, and sets the
    ''' watchdog limit for all later steps. While any client object exists, even one whose
    ''' connection has dropped, it only returns RC_NG_TCPCONNECTED, so TcpClose must come first.
    ''' </summary>
    Public Function TcpOpen() As Long
        If Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, 1) = 1 Then
            TcpOpen = RC_OK
            If m_pInfoMaster.m_TcpClient IsNot Nothing Then
                TcpOpen = RC_NG_TCPCONNECTED
            Else
                m_pInfoMaster.m_TcpClient = New TcpClient
                m_pInfoMaster.m_TcpClient.SendBufferSize = Send_BufferSize
                m_pInfoMaster.m_TcpClient.ReceiveBufferSize = Receive_BufferSize
                m_pInfoMaster.m_TcpClient.SendTimeout = Send_Timeout * 1000
                m_pInfoMaster.m_TcpClient.ReceiveTimeout = Receive_Timeout * 1000
                ' Example: Critical_Timeout 60 gives 60000 ms. The field is read only here, so a
                ' later change waits for the next TcpOpen.
                Interlocked.Exchange(m_pInfoMaster.m_Val_Critical_Timeout, Critical_Timeout * 1000)
                Try
                    m_pInfoMaster.m_TcpClient.Connect(Remote_IP_Address, Service_Port)
                Catch ex As Exception
                    m_Active_LastCatchMessage = ex.Message
                    ' The client is closed and dropped on failure, so TcpOpen can be called again.
                    m_pInfoMaster.m_TcpClient.Close()
                    m_pInfoMaster.m_TcpClient = Nothing
                    TcpOpen = RC_NG_TCPCONNECT
                End Try
            End If
        Else
            TcpOpen = RC_NG_DONECOMMANDED
        End If
        ' The gate is released on every path; on the refused path this undoes this call's own
        ' increment.
        Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, -1)
    End Function

    ''' <summary>
    ''' Waits for the gate instead of refusing, retrying every 25 ms. Each failed try adds back -1,
    ''' so the count returns to where it was before the try.
    ''' </summary>
    Public Sub TcpClose()
        While Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, 1) <> 1
            Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, -1)
            Thread.Sleep(25)
        End While
        ' Closing the socket sends no release; the association reference is simply dropped, so
        ' AssociateClose should run first for an orderly end.
        If m_pInfoMaster.m_TcpClient IsNot Nothing Then
            Try
                m_pInfoMaster.m_TcpClient.Close()
            Catch ex As Exception
                m_Active_LastCatchMessage = ex.Message
            End Try
        End If
        m_pInfoMaster.m_A_Associate = Nothing
        m_pInfoMaster.m_TcpClient = Nothing
        Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, -1)
    End Sub

    ''' <summary>
    ''' Negotiates an association over the open TCP connection on a background thread and keeps the
    ''' resulting A_Associate for Find and AssociateClose. It needs a connected client and no
    ''' association already held; the presentation contexts are rebuilt each time from
    ''' Enable_Verification.
    ''' </summary>
    Public Function AssociateOpen() As Long
        If Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, 1) = 1 Then
            AssociateOpen = RC_OK
            Dim tickCount0Prev, tickCount0Curr, ctimrval As Integer
            ' Three transfer syntax UIDs offered for every proposed context.
            Dim PresTransferCtx() As String = {"1.2.840.10008.1.2", "1.2.840.10008.1.2.1", "1.2.840.10008.1.2.2"}
            If m_pInfoMaster.m_TcpClient Is Nothing Then
                AssociateOpen = RC_NG_TCPNOCONNECTED
            ElseIf m_pInfoMaster.m_TcpClient.Connected Then
                If m_pInfoMaster.m_A_Associate IsNot Nothing Then
                    AssociateOpen = RC_NG_ASSOCIATECONNECTED
                Else
                    Try
                        m_pInfoAssociate.m_Called_AE_Title = Called_AE_Title
                        m_pInfoAssociate.m_Calling_AE_Title = Calling_AE_Title
                        ' Cleared first so a context from an earlier call, such as the
                        ' verification one after Enable_Verification is turned off, is not
                        ' proposed again.
                        m_pInfoAssociate.m_PresCtxHash.Clear()
                        m_pInfoAssociate.m_PresCtxHash("1.2.840.10008.5.1.4.31") = PresTransferCtx
                        If Enable_Verification Then
                            'Verificationサービスによる検疫もOK.. 
                            m_pInfoAssociate.m_PresCtxHash("1.2.840.10008.1.1") = PresTransferCtx
                        End If
                        If m_pInfoMaster.m_A_Associate IsNot Nothing Then
                            m_pInfoMaster.m_A_Associate = Nothing
                        End If
                        ' Setup order: the return code, watchdog flag and counter are reset, and
                        ' the running flag set to 1, before Start, so the wait loop cannot read a
                        ' stale 0 and return early.
                        m_pInfoMaster.m_hThread_Associate = New Thread(AddressOf FuncThread_Associate)
                        m_pInfoMaster.m_hThread_Associate.IsBackground = True
                        Interlocked.Exchange(m_pInfoAssociate.m_ReturnCode, 0)
                        Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
                        Interlocked.Exchange(m_pInfoMaster.m_Val_Critical_Timeout_Count, 0)
                        Interlocked.Exchange(m_pInfoAssociate.m_pFlag_Thread_ChildRunning, 1)
                        m_pInfoMaster.m_hThread_Associate.Start()
                        tickCount0Prev = Environment.TickCount
                        tickCount0Curr = tickCount0Prev
                        ctimrval = 0
                        ' Watchdog loop: each pass sleeps DEF_CRITICAL_INTERVALTIME, measures the
                        ' real elapsed ms with Environment.TickCount and adds it to the counter on
                        ' the next pass. Once the sum reaches the limit it raises the flag and the
                        ' loop ends; with limit 60000 and about 50 ms per pass, that takes about
                        ' 1200 passes.
                        While Interlocked.Add(m_pInfoAssociate.m_pFlag_Thread_ChildRunning, 0) <> 0 And _
                          Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) = 0
                            If Interlocked.Add(m_pInfoMaster.m_Val_Critical_Timeout_Count, ctimrval) >= m_pInfoMaster.m_Val_Critical_Timeout Then
                                Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 1)
                                ctimrval = DEF_CRITICAL_INTERVALTIME
                            Else
                                Thread.Sleep(DEF_CRITICAL_INTERVALTIME)
                                tickCount0Curr = Environment.TickCount
                                ' When TickCount wraps or has not moved, the pass counts as 0 ms
                                ' rather than a negative span, so the wait can only grow longer.
                                If tickCount0Curr > tickCount0Prev Then
                                    ctimrval = tickCount0Curr - tickCount0Prev
                                Else
                                    ctimrval = 0
                                End If
                                tickCount0Prev = tickCount0Curr
                            End If
                        End While
                        ' A child still running with the flag raised means a real timeout: the
                        ' thread is aborted and RC_NG_ASSOCIATE_CRITICAL returned. Otherwise the
                        ' child has finished, and its code is read after a short Join.
                        If Interlocked.Add(m_pInfoAssociate.m_pFlag_Thread_ChildRunning, 0) <> 0 And _
                           Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) <> 0 Then
                            m_pInfoMaster.m_hThread_Associate.Abort()
                            m_pInfoMaster.m_hThread_Associate = Nothing
                            AssociateOpen = RC_NG_ASSOCIATE_CRITICAL
                            Exit Try
                        Else
                            ' Gives the child up to 100 ms to leave its routine after clearing its
                            ' flag, before the thread reference is dropped.
                            m_pInfoMaster.m_hThread_Associate.Join(100)
                            m_pInfoMaster.m_hThread_Associate = Nothing
                            AssociateOpen = Interlocked.Add(m_pInfoAssociate.m_ReturnCode, 0)
                        End If
                    Catch ex As Exception
                        m_Active_LastCatchMessage = ex.Message
                        AssociateOpen = RC_NG_ASSOCIATE
                    End Try
                    ' A failed association, including one that threw, is dropped, so that
                    ' AssociateOpen can be tried again.
                    If AssociateOpen <> RC_OK Then
                        m_pInfoMaster.m_A_Associate = Nothing
                    End If
                End If
            Else
                ' A client that exists but reports not connected gets the same code as no client;
                ' TcpClose and TcpOpen are then needed.
                AssociateOpen = RC_NG_TCPNOCONNECTED
            End If
        Else
            AssociateOpen = RC_NG_DONECOMMANDED
        End If
        Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, -1)
    End Function

    ''' <summary>
    ''' Ends the association with a release (request and reply) or, when AbortFlag is True, an abort
    ''' (request only), on a background thread under the same watchdog as AssociateOpen. No code is
    ''' returned; the thread's code stays in m_pInfoRelease or m_pInfoAbort. Whatever the outcome,
    ''' the association reference is dropped at the end, while the TCP connection stays open.
    ''' </summary>
    Public Sub AssociateClose(Optional AbortFlag As Boolean = False)
        While Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, 1) <> 1
            Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, -1)
            Thread.Sleep(25)
        End While
        ' With no client, a dropped connection or no association, nothing is sent, but the
        ' references are still cleared below.
        If m_pInfoMaster.m_TcpClient Is Nothing Then
        ElseIf m_pInfoMaster.m_TcpClient.Connected = False Then
        ElseIf m_pInfoMaster.m_A_Associate Is Nothing Then
        Else
            Dim tickCount0Prev, tickCount0Curr, ctimrval As Integer
            If AbortFlag Then
                If m_pInfoAbort.m_A_Abort IsNot Nothing Then
                    m_pInfoAbort.m_A_Abort = Nothing
                End If
                m_pInfoMaster.m_hThread_Abort = New Thread(AddressOf FuncThread_Abort)
                m_pInfoMaster.m_hThread_Abort.IsBackground = True
                Interlocked.Exchange(m_pInfoAbort.m_ReturnCode, 0)
                Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
                Interlocked.Exchange(m_pInfoMaster.m_Val_Critical_Timeout_Count, 0)
                Interlocked.Exchange(m_pInfoAbort.m_pFlag_Thread_ChildRunning, 1)
                m_pInfoMaster.m_hThread_Abort.Start()
                tickCount0Prev = Environment.TickCount
                tickCount0Curr = tickCount0Prev
                ctimrval = 0
                While Interlocked.Add(m_pInfoAbort.m_pFlag_Thread_ChildRunning, 0) <> 0 And _
                      Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) = 0
                    If Interlocked.Add(m_pInfoMaster.m_Val_Critical_Timeout_Count, ctimrval) >= m_pInfoMaster.m_Val_Critical_Timeout Then
                        Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 1)
                        ctimrval = DEF_CRITICAL_INTERVALTIME
                    Else
                        Thread.Sleep(DEF_CRITICAL_INTERVALTIME)
                        tickCount0Curr = Environment.TickCount
                        If tickCount0Curr > tickCount0Prev Then
                            ctimrval = tickCount0Curr - tickCount0Prev
                        Else
                            ctimrval = 0
                        End If
                        tickCount0Prev = tickCount0Curr
                    End If
                End While
                ' On a timeout the abort thread is aborted; either way the Sub goes on to clear
                ' the association.
                If Interlocked.Add(m_pInfoAbort.m_pFlag_Thread_ChildRunning, 0) <> 0 And _
                   Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) <> 0 Then
                    m_pInfoMaster.m_hThread_Abort.Abort()
                Else
                    m_pInfoMaster.m_hThread_Abort.Join(100)
                End If
                m_pInfoMaster.m_hThread_Abort = Nothing
                'Thread中の Exit時の Return Codeを見たい場合には 繁雑化するため m_pInfoAbort.m_ReturnCodeを参照
            Else
                If m_pInfoRelease.m_A_Release IsNot Nothing Then
                    m_pInfoRelease.m_A_Release = Nothing
                End If
                m_pInfoMaster.m_hThread_Release = New Thread(AddressOf FuncThread_Release)
                m_pInfoMaster.m_hThread_Release.IsBackground = True
                Interlocked.Exchange(m_pInfoRelease.m_ReturnCode, 0)
                Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
                Interlocked.Exchange(m_pInfoMaster.m_Val_Critical_Timeout_Count, 0)
                Interlocked.Exchange(m_pInfoRelease.m_pFlag_Thread_ChildRunning, 1)
                m_pInfoMaster.m_hThread_Release.Start()
                tickCount0Prev = Environment.TickCount
                tickCount0Curr = tickCount0Prev
                ctimrval = 0
                While Interlocked.Add(m_pInfoRelease.m_pFlag_Thread_ChildRunning, 0) <> 0 And _
                      Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) = 0
                    If Interlocked.Add(m_pInfoMaster.m_Val_Critical_Timeout_Count, ctimrval) >= m_pInfoMaster.m_Val_Critical_Timeout Then
                        Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 1)
                        ctimrval = DEF_CRITICAL_INTERVALTIME
                    Else
                        Thread.Sleep(DEF_CRITICAL_INTERVALTIME)
                        tickCount0Curr = Environment.TickCount
                        If tickCount0Curr > tickCount0Prev Then
                            ctimrval = tickCount0Curr - tickCount0Prev
                        Else
                            ctimrval = 0
                        End If
                        tickCount0Prev = tickCount0Curr
                    End If
                End While
                ' The release thread gets the same timeout handling, and the Sub again carries on
                ' to clear the association.
                If Interlocked.Add(m_pInfoRelease.m_pFlag_Thread_ChildRunning, 0) <> 0 And _
                   Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) <> 0 Then
                    m_pInfoMaster.m_hThread_Release.Abort()
                Else
                    m_pInfoMaster.m_hThread_Release.Join(100)
                End If
                m_pInfoMaster.m_hThread_Release = Nothing
                'Thread中の Exit時の Return Codeを見たい場合には 繁雑化するため m_pInfoRelease.m_ReturnCodeを参照
            End If
        End If
        ' Cleared on every path, so AssociateOpen can start a new association on the same
        ' connection.
        m_pInfoAbort.m_A_Abort = Nothing
        m_pInfoRelease.m_A_Release = Nothing
        m_pInfoMaster.m_A_Associate = Nothing
        Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, -1)
    End Sub

    ''' <summary>
    ''' Sends one C-FIND with FindDicomSet as the key set on the open association and returns the
    ''' number of matches kept, or a negative RC_ code. Given an array, matches go into RspDicomsets
    ''' from its lower bound: OffsetCount pending matches are dropped first, and the search is
    ''' cancelled once LimitCount (cut to the array length) have been kept. Without an array, only
    ''' the count is returned.
    ''' </summary>
    Public Function Find(ByVal FindDicomSet As DicomSet, _
                         Optional ByRef RspDicomsets() As DicomSet = Nothing, _
                         Optional ByVal LimitCount As Integer = 1, _
                         Optional ByVal OffsetCount As Integer = 0) As Long
        'Findを実行し、得られたDicomsetを引数として返す
        If Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, 1) = 1 Then
            Find = RC_OK   'コマンドチェック
            If FindDicomSet Is Nothing Then
                Find = RC_NG_FIND_PARAM_KEYNULL
            ElseIf LimitCount < 1 Then
                Find = RC_NG_FIND_PARAM_LIMIT
            ElseIf OffsetCount < 0 Then
                Find = RC_NG_FIND_PARAM_OFFSET
            ElseIf m_pInfoMaster.m_TcpClient Is Nothing Then
                Find = RC_NG_TCPNOCONNECTED
            ElseIf m_pInfoMaster.m_TcpClient.Connected Then
                If m_pInfoMaster.m_A_Associate Is Nothing Then
                    Find = RC_NG_ASSOCIATENOCONNECTED
                Else
                    Try
                        ' Any FindCancel made before this point is discarded.
                        Interlocked.Exchange(m_pInfoFind.m_pFlag_Cancel, 0)
                        Dim tickCount0Prev, tickCount0Curr, ctimrval As Integer
                        If RspDicomsets IsNot Nothing Then
                            m_pInfoFind.m_Flag_FindRspDicomsets = True
                            ' Example: an array declared (4) has bounds 0 to 4, so MaxCount is 5,
                            ' cut to LimitCount when smaller; with the default LimitCount 1, only
                            ' one match is kept.
                            m_pInfoFind.m_FindDicomsetsBase = RspDicomsets.GetLowerBound(0)
                            m_pInfoFind.m_FindDicomsetsMaxCount = RspDicomsets.GetUpperBound(0) - m_pInfoFind.m_FindDicomsetsBase + 1
                            If m_pInfoFind.m_FindDicomsetsMaxCount > LimitCount Then
                                m_pInfoFind.m_FindDicomsetsMaxCount = LimitCount
                            End If
                            ' The Find thread writes into the caller's array object itself, so
                            ' matches appear in it directly.
                            m_pInfoFind.m_FindRspDicomsets = RspDicomsets
                        Else
                            m_pInfoFind.m_Flag_FindRspDicomsets = False
                            m_pInfoFind.m_FindDicomsetsBase = 0
                            m_pInfoFind.m_FindDicomsetsMaxCount = LimitCount
                            m_pInfoFind.m_FindRspDicomsets = prv_DummyDataset
                        End If
                        m_pInfoFind.m_FindDicomset = FindDicomSet
                        m_pInfoFind.m_FindDicomsetsSkipCount = OffsetCount
                        If m_pInfoFind.m_C_Find IsNot Nothing Then
                            m_pInfoFind.m_C_Find = Nothing
                        End If
                        ' Same start and watchdog sequence as AssociateOpen, using the Find
                        ' thread's running flag.
                        m_pInfoMaster.m_hThread_Find = New Thread(AddressOf FuncThread_Find)
                        m_pInfoMaster.m_hThread_Find.IsBackground = True
                        Interlocked.Exchange(m_pInfoFind.m_ReturnCode, 0)
                        Interlocked.Exchange(m_pInfoMaster.m_pFlag_CriticalTimeout, 0)
                        Interlocked.Exchange(m_pInfoMaster.m_Val_Critical_Timeout_Count, 0)
                        Interlocked.Exchange(m_pInfoFind.m_pFlag_Thread_ChildRunning, 1)
                        m_pInfoMaster.m_hThread_Find.Start()
                        tickCount0Prev = Environment.TickCount
                        tickCount0Curr = tickCount0Prev
                        ctimrval = 0
                        While Interlocked.Add(m_pInfoFind.m_pFlag_Thread_ChildRunning, 0) <> 0 And _
                          Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) = 0
                            If Interlocked.Add(m_pInfoMaster.m_Val_Critical_Timeout_Count, ctimrval) >= m_pInfoMaster.m_Val_Critical_Timeout Then
                                Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 1)
                                ctimrval = DEF_CRITICAL_INTERVALTIME
                            Else
                                Thread.Sleep(DEF_CRITICAL_INTERVALTIME)
                                tickCount0Curr = Environment.TickCount
                                If tickCount0Curr > tickCount0Prev Then
                                    ctimrval = tickCount0Curr - tickCount0Prev
                                Else
                                    ctimrval = 0
                                End If
                                tickCount0Prev = tickCount0Curr
                            End If
                        End While
                        ' A timeout aborts the thread mid-search and returns RC_NG_FIND_CRITICAL;
                        ' otherwise the thread's own result is returned, a count or one of its
                        ' negative codes.
                        If Interlocked.Add(m_pInfoFind.m_pFlag_Thread_ChildRunning, 0) <> 0 And _
                           Interlocked.Add(m_pInfoMaster.m_pFlag_CriticalTimeout, 0) <> 0 Then
                            m_pInfoMaster.m_hThread_Find.Abort()
                            m_pInfoMaster.m_hThread_Find = Nothing
                            Find = RC_NG_FIND_CRITICAL
                            Exit Try
                        Else
                            m_pInfoMaster.m_hThread_Find.Join(100)
                            m_pInfoMaster.m_hThread_Find = Nothing
                            Find = Interlocked.Add(m_pInfoFind.m_ReturnCode, 0)
                        End If
                    Catch ex As Exception
                        m_Active_LastCatchMessage = ex.Message
                        If m_pInfoFind.m_C_Find IsNot Nothing Then
                            m_pInfoFind.m_C_Find = Nothing
                        End If
                        Find = RC_NG_ASSOCIATE
                    End Try
                End If
            Else
                Find = RC_NG_TCPNOCONNECTED
            End If
        Else
            Find = RC_NG_DONECOMMANDED
        End If
        ' The C_Find object is dropped after every call, so each Find builds a new one.
        m_pInfoFind.m_C_Find = Nothing
        Interlocked.Add(m_pInfoMaster.m_pFlag_Command_Running, -1)
    End Function

    ''' <summary>
    ''' Only raises m_pFlag_Cancel, without taking the gate, so another thread can call it while
    ''' Find waits. The Find thread sees it before its next ReadRPS, sends the cancel request and
    ''' drains the rest. It has no effect when no Find is running, because Find clears the flag at
    ''' its start.
    ''' </summary>
    Public Sub FindCancel()
        'Findを中断する
        Interlocked.Exchange(m_pInfoFind.m_pFlag_Cancel, 1)
    End Sub
#End Region

End Class
