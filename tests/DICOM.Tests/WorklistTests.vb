Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports dcmNET
Imports dcmNET.Data

''' <summary>dcmtk's wlmscpfs on a free loopback port, serving the entries in worklist/*.dump.</summary>
Friend Class WorklistServer
    Implements IDisposable

    ''' <summary>
    ''' The AE title is also the name of the server's data folder under -dfp; as ErrorCodes shows,
    ''' other called AE titles are refused.
    ''' </summary>
    Public Const AETitle As String = "WLTEST"
    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly Log As String
    Private ReadOnly m_Process As Process

    Public Sub New(Optional ByVal options As String = "")
        Dim dir As String = NewTempDir()
        Dim ae As String = Path.Combine(dir, AETitle)
        Directory.CreateDirectory(ae)
        ' wlmscpfs needs a lockfile in the AE folder before it serves the entries there.
        File.WriteAllText(Path.Combine(ae, "lockfile"), "")
        For Each dump As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "worklist"), "*.dump")
            ' Each text dump becomes a binary worklist file with the .wl extension that the server
            ' reads.
            Run("dump2dcm", "-g """ & dump & """ """ & Path.Combine(ae, Path.GetFileNameWithoutExtension(dump) & ".wl") & """")
        Next
        Log = Path.Combine(dir, "server.log")
        ' exec replaces the shell with wlmscpfs, so Kill in Dispose stops the server itself and
        ' not only sh; all verbose output goes to the log the tests read.
        m_Process = Process.Start("sh", "-c ""exec wlmscpfs -v " & options & " -dfp '" & dir & "' " & Port & " > '" & Log & "' 2>&1""")
        ' It waits up to 100 × 100 ms = 10 s for the log to show the server waiting; after that
        ' the tests go on regardless.
        For i As Integer = 1 To 100
            If File.Exists(Log) AndAlso File.ReadAllText(Log).Contains("Waiting") Then Exit For
            Thread.Sleep(100)
        Next
    End Sub

    Public Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' Binding to port 0 lets the system choose a free port, which is released at once so that
        ' the server can take it.
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Process.Kill()
        ' WaitForExit makes sure the server has stopped before Dispose returns.
        m_Process.WaitForExit()
    End Sub
End Class

''' <summary>dntMwmScu against a live worklist server.</summary>
Public Class WorklistTests
    Implements IClassFixture(Of WorklistFixture)

    ''' <summary>
    ''' One server, made by WorklistFixture, serves every test in this class.
    ''' </summary>
    Private ReadOnly m_Server As WorklistServer

    Public Sub New(ByVal fixture As WorklistFixture)
        m_Server = fixture.Server
        ' StaticProperties is shared by all tests, so the identity MainForm1 sets, which
        ' ProgramTests check, is set again here.
        StaticProperties.AET = "velmerel"
        StaticProperties.IMPLEMENTATION_CLASS = "1.2.392.200243.200.1.999999999"
        StaticProperties.IMPLEMENTATION_VERSION = "VelmeRel_VER_1.0"
        StaticProperties.VERBOSE = False
    End Sub

    ''' <summary>
    ''' Accession number and patient name are empty so that they are returned, and patient ID is the
    ''' matching key; an empty ID matches every entry.
    ''' </summary>
    Private Shared Function Keys(ByVal patientID As String) As DicomSet
        Dim set1 As New DicomSet
        set1.AddElement(New DicomElement(&H8, &H50, "SH", ""))
        set1.AddElement(New DicomElement(&H10, &H10, "PN", ""))
        set1.AddElement(New DicomElement(&H10, &H20, "LO", patientID))
        Return set1
    End Function

    Private Shared Function Connected(ByVal server As WorklistServer) As dntMwmScu
        ' The calling AE title GATEWAY shows up in the server log.
        Dim scu As New dntMwmScu With {.Service_Port = server.Port, .Called_AE_Title = WorklistServer.AETitle, .Calling_AE_Title = "GATEWAY"}
        Assert.Equal(scu.RC_OK, scu.TcpOpen())
        Assert.Equal(scu.RC_OK, scu.AssociateOpen())
        Return scu
    End Function

    ''' <summary>A value of a response, read back from the file it makes.</summary>
    Private Shared Function Value(ByVal response As DicomSet, ByVal tag As String) As String
        ' The response is written in Explicit VR Little Endian so that dcmdump, through DumpValue,
        ' can read a value back.
        Dim file As String = Path.Combine(NewTempDir(), "response.dcm")
        Dim dicom As New DicomFile(response)
        dicom.TransferSyntaxUID = "1.2.840.10008.1.2.1"
        dicom.Write(file)
        Return DumpValue(file, tag)
    End Function

    <Fact>
    Public Sub Query_ByPatientIdAndEveryEntry()
        ' Verbose output is turned on here only; the constructor turns it off again for each test.
        StaticProperties.VERBOSE = True
        Dim scu As dntMwmScu = Connected(m_Server)
        Dim results(9) As DicomSet
        ' Find returns the number of matches and fills results from index 0, and the unused slots
        ' stay Nothing.
        Assert.Equal(1L, scu.Find(Keys("P002"), results, 10))
        Assert.Equal("SUZUKI^HANAKO", Value(results(0), "0010,0010"))
        Assert.Equal("ACC002", Value(results(0), "0008,0050"))
        Assert.Null(results(1))
        ' There are three entries and they arrive in no fixed order, so their IDs are sorted
        ' before comparing.
        Assert.Equal(3L, scu.Find(Keys(""), results, 10))
        Assert.Equal({"P001", "P002", "P003"}, results.Take(3).Select(Function(r) Value(r, "0010,0020")).OrderBy(Function(id) id))
        scu.AssociateClose()
        scu.TcpClose()
        Assert.Contains("Association Release", File.ReadAllText(m_Server.Log))
        Assert.Contains(":GATEWAY -> WLTEST", File.ReadAllText(m_Server.Log))
    End Sub

    <Fact>
    Public Sub LimitCountStopsAndOffsetCountSkips()
        Dim scu As dntMwmScu = Connected(m_Server)
        Dim results(9) As DicomSet
        ' A limit of 1 stops the find after the first match.
        Assert.Equal(1L, scu.Find(Keys(""), results, 1))
        ' The responses left from the cancelled find are not taken for the next one.
        Assert.Equal(1L, scu.Find(Keys("P003"), results, 10))
        Assert.Equal("SATO^JIRO", Value(results(0), "0010,0010"))
        ' Offset 1 skips the first of three matches, leaving 2.
        Assert.Equal(2L, scu.Find(Keys(""), results, 10, 1))
        Assert.Equal(2L, scu.Find(Keys(""), results, 2))
        ' Called with only keys, Find returns 1.
        Assert.Equal(1L, scu.Find(Keys("")))
        scu.AssociateClose()
        scu.TcpClose()
    End Sub

    <Fact>
    Public Sub FindCancelAndAbort()
        ' --sleep-during 1 makes the server pause during the find, so the find takes long enough
        ' to be cancelled.
        Using slow As New WorklistServer("--sleep-during 1")
            Dim scu As dntMwmScu = Connected(slow)
            Dim results(9) As DicomSet
            ' FindCancel comes from another thread 1.5 s into Find, while Find is still waiting
            ' for responses.
            Dim canceller As New Thread(Sub()
                                            Thread.Sleep(1500)
                                            scu.FindCancel()
                                        End Sub)
            canceller.Start()
            ' A cancelled find returns RC_OK rather than a count.
            Assert.Equal(scu.RC_OK, scu.Find(Keys(""), results, 10))
            ' The association still works after the cancel.
            Assert.Equal(1L, scu.Find(Keys("P001"), results, 10))
            ' AssociateClose(True) aborts rather than releases, which the server logs as
            ' Association Aborted; the sleep gives it time to write the log.
            scu.AssociateClose(True)
            scu.TcpClose()
            Thread.Sleep(500)
            Assert.Contains("Association Aborted", File.ReadAllText(slow.Log))
        End Using
    End Sub

    <Fact>
    Public Sub ErrorCodes()
        ' Nothing listens on this port, so TcpOpen cannot connect.
        Dim scu As New dntMwmScu With {.Service_Port = WorklistServer.FreePort(), .Called_AE_Title = WorklistServer.AETitle}
        ' The parameters are checked before the connection: null keys, a limit of 0 and a negative
        ' offset each have their own code.
        Assert.Equal(scu.RC_NG_FIND_PARAM_KEYNULL, scu.Find(Nothing))
        Assert.Equal(scu.RC_NG_FIND_PARAM_LIMIT, scu.Find(Keys(""), Nothing, 0))
        Assert.Equal(scu.RC_NG_FIND_PARAM_OFFSET, scu.Find(Keys(""), Nothing, 1, -1))
        ' Without a TCP connection, Find and AssociateOpen both report RC_NG_TCPNOCONNECTED.
        Assert.Equal(scu.RC_NG_TCPNOCONNECTED, scu.Find(Keys("")))
        Assert.Equal(scu.RC_NG_TCPNOCONNECTED, scu.AssociateOpen())
        Assert.Equal(scu.RC_NG_TCPCONNECT, scu.TcpOpen())
        ' A failed connect leaves its exception message in LastCatchMessage.
        Assert.NotEqual("", scu.LastCatchMessage)

        scu.Service_Port = m_Server.Port
        Assert.Equal(scu.RC_OK, scu.TcpOpen())
        ' A second TcpOpen while connected is refused.
        Assert.Equal(scu.RC_NG_TCPCONNECTED, scu.TcpOpen())
        Assert.Equal(scu.RC_NG_ASSOCIATENOCONNECTED, scu.Find(Keys("")))
        scu.Called_AE_Title = "UNKNOWN"
        ' An unknown called AE title is rejected, and Find still finds no association afterwards.
        Assert.Equal(scu.RC_NG_ASSOCIATE, scu.AssociateOpen())
        Assert.Equal(scu.RC_NG_ASSOCIATENOCONNECTED, scu.Find(Keys("")))
        scu.TcpClose()

        scu.Called_AE_Title = WorklistServer.AETitle
        Assert.Equal(scu.RC_OK, scu.TcpOpen())
        Assert.Equal(scu.RC_OK, scu.AssociateOpen())
        ' A second AssociateOpen on a live association is refused.
        Assert.Equal(scu.RC_NG_ASSOCIATECONNECTED, scu.AssociateOpen())
        scu.AssociateClose()
        scu.TcpClose()
    End Sub

End Class

Public Class WorklistFixture
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes this fixture once for WorklistTests, so one server serves the whole class and is
    ''' stopped in Dispose.
    ''' </summary>
    Friend ReadOnly Server As New WorklistServer()

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Dispose()
    End Sub
End Class
