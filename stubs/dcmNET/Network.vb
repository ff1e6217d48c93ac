' Stand-in for the dcmNET DICOM library, which no registry serves: the DICOM upper layer
' (association, release, abort) and the C-FIND service user over a connected TcpClient, with only
' the members that the program calls public.
Imports System.Net.Sockets
Imports dcmNET.Data
Imports dcmNET.Dictionary

Namespace dcmNET

    Public Class A_Associate
        Private ReadOnly m_Stream As NetworkStream
        Private ReadOnly m_Calling As String
        Private ReadOnly m_Called As String
        Private ReadOnly m_Proposed As New Dictionary(Of Byte, KeyValuePair(Of String, String()))
        Private ReadOnly m_Accepted As New Dictionary(Of Byte, String)
        Private ReadOnly m_Pdvs As New Queue(Of Byte())
        Private m_PeerMaxLength As Integer = 0
        Private m_MessageID As Integer = 0

        ''' <summary>presContexts: abstract syntax UID to the transfer syntax UIDs offered for it.</summary>
        Public Sub New(ByVal client As TcpClient, ByVal callingAE As String, ByVal calledAE As String, ByVal presContexts As Hashtable, ByVal userInfo As Object)
            m_Stream = client.GetStream()
            m_Calling = callingAE
            m_Called = calledAE
            Dim id As Byte = 1
            For Each entry As DictionaryEntry In presContexts
                m_Proposed(id) = New KeyValuePair(Of String, String())(CStr(entry.Key), CType(entry.Value, String()))
                id = CByte(id + 2)
            Next
        End Sub

        ''' <summary>Sends the A-ASSOCIATE-RQ.</summary>
        Public Sub WriteRQ()
            Dim body As New MemoryStream
            body.Write({0, 1, 0, 0}, 0, 4)
            body.Write(AETitle(m_Called), 0, 16)
            body.Write(AETitle(m_Calling), 0, 16)
            body.Write(New Byte(31) {}, 0, 32)
            WriteItem(body, &H10, Encoding.ASCII.GetBytes("1.2.840.10008.3.1.1.1"))
            For Each pc As KeyValuePair(Of Byte, KeyValuePair(Of String, String())) In m_Proposed
                Dim sub1 As New MemoryStream
                sub1.Write({pc.Key, 0, 0, 0}, 0, 4)
                WriteItem(sub1, &H30, Encoding.ASCII.GetBytes(pc.Value.Key))
                For Each ts As String In pc.Value.Value
                    WriteItem(sub1, &H40, Encoding.ASCII.GetBytes(ts))
                Next
                WriteItem(body, &H20, sub1.ToArray())
            Next
            Dim user As New MemoryStream
            WriteItem(user, &H51, BigEndian(StaticProperties.MAXIMUN_LENGTH, 4))
            WriteItem(user, &H52, Encoding.ASCII.GetBytes(StaticProperties.IMPLEMENTATION_CLASS))
            WriteItem(user, &H55, Encoding.ASCII.GetBytes(StaticProperties.IMPLEMENTATION_VERSION))
            WriteItem(body, &H50, user.ToArray())
            WritePdu(1, body.ToArray())
        End Sub

        ''' <summary>Reads the A-ASSOCIATE-AC: the accepted presentation contexts and the peer's maximum PDU length.</summary>
        Public Sub ReadRPS()
            Dim type As Byte
            Dim body As Byte() = ReadPdu(type)
            If type <> 2 Then Throw New IOException("Association not accepted: PDU type " & type & " " & BitConverter.ToString(body))
            Dim pos As Integer = 68
            While pos + 4 <= body.Length
                Dim itemType As Byte = body(pos)
                Dim length As Integer = CInt(DicomSet.ReadNumber(body, pos + 2, 2, True))
                If itemType = &H21 AndAlso body(pos + 6) = 0 Then
                    ' Accepted: the transfer syntax sub-item follows the four-byte header.
                    Dim tsLength As Integer = CInt(DicomSet.ReadNumber(body, pos + 10, 2, True))
                    m_Accepted(body(pos + 4)) = Encoding.ASCII.GetString(body, pos + 12, tsLength).TrimEnd(ChrW(0), " "c)
                ElseIf itemType = &H50 Then
                    Dim subPos As Integer = pos + 4
                    While subPos + 4 <= pos + 4 + length
                        If body(subPos) = &H51 Then m_PeerMaxLength = CInt(DicomSet.ReadNumber(body, subPos + 4, 4, True))
                        subPos += 4 + CInt(DicomSet.ReadNumber(body, subPos + 2, 2, True))
                    End While
                End If
                pos += 4 + length
            End While
        End Sub

        ''' <summary>The ID of the accepted presentation context for the abstract syntax.</summary>
        Public Function GetPresentationContextID(ByVal abstractSyntax As String) As Byte
            For Each pc As KeyValuePair(Of Byte, KeyValuePair(Of String, String())) In m_Proposed
                If pc.Value.Key = abstractSyntax AndAlso m_Accepted.ContainsKey(pc.Key) Then Return pc.Key
            Next
            Throw New InvalidOperationException("No accepted presentation context for " & abstractSyntax)
        End Function

        Friend Function TransferSyntax(ByVal presContextID As Byte) As String
            Return m_Accepted(presContextID)
        End Function

        Friend Function NextMessageID() As Integer
            m_MessageID += 1
            Return m_MessageID
        End Function

        ''' <summary>Sends a message (command or data set) as P-DATA-TF PDUs within the peer's maximum length.</summary>
        Friend Sub WriteMessage(ByVal presContextID As Byte, ByVal command As Boolean, ByVal data As Byte())
            Dim fragment As Integer = If(m_PeerMaxLength > 6, m_PeerMaxLength - 6, Math.Max(data.Length, 1))
            Dim pos As Integer = 0
            Do
                Dim count As Integer = Math.Min(fragment, data.Length - pos)
                Dim last As Boolean = pos + count >= data.Length
                Dim pdu As New MemoryStream
                pdu.Write(BigEndian(count + 2, 4), 0, 4)
                pdu.WriteByte(presContextID)
                pdu.WriteByte(CByte(If(command, 1, 0) Or If(last, 2, 0)))
                pdu.Write(data, pos, count)
                WritePdu(4, pdu.ToArray())
                pos += count
            Loop Until pos >= data.Length
        End Sub

        ''' <summary>Reads the next whole message; command tells whether it was a command set.</summary>
        Friend Function ReadMessage(ByRef command As Boolean) As Byte()
            Dim message As New MemoryStream
            Do
                While m_Pdvs.Count = 0
                    Dim type As Byte
                    Dim body As Byte() = ReadPdu(type)
                    If type <> 4 Then Throw New IOException("Unexpected PDU type " & type & " " & BitConverter.ToString(body))
                    Dim pos As Integer = 0
                    While pos + 6 <= body.Length
                        Dim length As Integer = CInt(DicomSet.ReadNumber(body, pos, 4, True))
                        Dim pdv As Byte() = New Byte(length - 1) {}
                        Array.Copy(body, pos + 4, pdv, 0, length)
                        m_Pdvs.Enqueue(pdv)
                        pos += 4 + length
                    End While
                End While
                Dim item As Byte() = m_Pdvs.Dequeue()
                command = (item(1) And 1) = 1
                message.Write(item, 2, item.Length - 2)
                If (item(1) And 2) = 2 Then Return message.ToArray()
            Loop
        End Function

        Friend Sub WritePdu(ByVal type As Byte, ByVal body As Byte())
            Dim header As Byte() = {type, 0, 0, 0, 0, 0}
            Array.Copy(BigEndian(body.Length, 4), 0, header, 2, 4)
            m_Stream.Write(header, 0, 6)
            m_Stream.Write(body, 0, body.Length)
            m_Stream.Flush()
        End Sub

        ''' <summary>Reads one PDU; an A-ABORT throws.</summary>
        Friend Function ReadPdu(ByRef type As Byte) As Byte()
            Dim header As Byte() = ReadExactly(6)
            type = header(0)
            Dim body As Byte() = ReadExactly(CInt(DicomSet.ReadNumber(header, 2, 4, True)))
            If type = 7 Then Throw New IOException("Association aborted by the peer")
            Return body
        End Function

        ''' <summary>Drops the P-DATA values read but not yet taken.</summary>
        Friend Sub ClearPending()
            m_Pdvs.Clear()
        End Sub

        Private Function ReadExactly(ByVal count As Integer) As Byte()
            Dim buffer As Byte() = New Byte(count - 1) {}
            Dim pos As Integer = 0
            While pos < count
                Dim n As Integer = m_Stream.Read(buffer, pos, count - pos)
                If n <= 0 Then Throw New IOException("Connection closed by the peer")
                pos += n
            End While
            Return buffer
        End Function

        Private Shared Function AETitle(ByVal title As String) As Byte()
            Return Encoding.ASCII.GetBytes(If(title, "").PadRight(16).Substring(0, 16))
        End Function

        Private Shared Sub WriteItem(ByVal ms As MemoryStream, ByVal type As Byte, ByVal content As Byte())
            ms.Write({type, 0}, 0, 2)
            ms.Write(BigEndian(content.Length, 2), 0, 2)
            ms.Write(content, 0, content.Length)
        End Sub

        Private Shared Function BigEndian(ByVal value As Integer, ByVal size As Integer) As Byte()
            Return DicomSet.NumberBytes(value, size, True)
        End Function
    End Class

    Public Class A_Release
        Private ReadOnly m_Associate As A_Associate

        Public Sub New(ByVal associate As A_Associate)
            m_Associate = associate
        End Sub

        Public Sub WriteRQ()
            m_Associate.WritePdu(5, New Byte(3) {})
        End Sub

        ''' <summary>Waits for the A-RELEASE-RP, passing over responses still on the way.</summary>
        Public Sub ReadRPS()
            m_Associate.ClearPending()
            Dim type As Byte
            Do
                m_Associate.ReadPdu(type)
                If type <> 4 AndAlso type <> 6 Then Throw New IOException("Unexpected PDU type " & type & " while releasing")
            Loop Until type = 6
        End Sub
    End Class

    Public Class A_Abort
        Private ReadOnly m_Associate As A_Associate

        Public Sub New(ByVal associate As A_Associate)
            m_Associate = associate
        End Sub

        ''' <summary>Sends an A-ABORT from the service user; no reply is awaited.</summary>
        Public Sub WriteRQ()
            m_Associate.WritePdu(7, New Byte(3) {})
        End Sub
    End Class

    Public Class C_Find
        Private ReadOnly m_Associate As A_Associate
        Private m_MessageID As Integer
        Private m_Keys As DicomSet

        Public AffectedSOPClassUID As String = ""
        Public PresContextID As Byte
        ''' <summary>Status of the last response read.</summary>
        Public Status As Integer

        Public Sub New(ByVal associate As A_Associate)
            m_Associate = associate
        End Sub

        ''' <summary>Sends the C-FIND-RQ command and its identifier.</summary>
        Public Sub WriteRQ(ByVal keys As DicomSet)
            m_Keys = keys
            m_MessageID = m_Associate.NextMessageID()
            Dim command As New DicomSet
            command.AddElement(New DicomElement(0, 2, "UI", AffectedSOPClassUID))
            command.AddElement(New DicomElement(0, &H100, "US", &H20))
            command.AddElement(New DicomElement(0, &H110, "US", m_MessageID))
            command.AddElement(New DicomElement(0, &H700, "US", 0))
            command.AddElement(New DicomElement(0, &H800, "US", 0))
            WriteCommand(command)
            m_Associate.WriteMessage(PresContextID, False, keys.Encode(m_Associate.TransferSyntax(PresContextID)))
        End Sub

        ''' <summary>
        ''' Reads the next C-FIND-RSP: its identifier, or Nothing when it has none.
        ''' </summary>
        Public Function ReadRPS() As DicomSet
            Do
                Dim isCommand As Boolean
                Dim command As DicomSet = DicomSet.Decode(m_Associate.ReadMessage(isCommand), DicomDictionary.IMPLICIT_LITTLE, Nothing)
                If Not isCommand Then Throw New IOException("Data set received where a command was expected")
                Dim identifier As Byte() = Nothing
                If CommandNumber(command, &H800) <> &H101 Then identifier = m_Associate.ReadMessage(isCommand)
                If CommandNumber(command, &H100) = &H8020 Then
                    Status = CommandNumber(command, &H900)
                    If identifier Is Nothing Then Return Nothing
                    Return DicomSet.Decode(identifier, m_Associate.TransferSyntax(PresContextID), m_Keys)
                End If
            Loop
        End Function

        ''' <summary>Sends the C-CANCEL-RQ for this request.</summary>
        Public Sub WriteCancelRQ()
            Dim command As New DicomSet
            command.AddElement(New DicomElement(0, &H100, "US", &HFFF))
            command.AddElement(New DicomElement(0, &H120, "US", m_MessageID))
            command.AddElement(New DicomElement(0, &H800, "US", &H101))
            WriteCommand(command)
        End Sub

        Private Sub WriteCommand(ByVal command As DicomSet)
            m_Associate.WriteMessage(PresContextID, True, command.EncodeWithGroupLength(0, DicomDictionary.IMPLICIT_LITTLE))
        End Sub

        Private Shared Function CommandNumber(ByVal command As DicomSet, ByVal element As Integer) As Integer
            Dim e As DicomElement = command.Item(CUInt(element))
            If e Is Nothing Then Return -1
            Dim bytes As Byte() = DirectCast(e.Value, Byte())
            Return CInt(DicomSet.ReadNumber(bytes, 0, Math.Min(bytes.Length, 2), False))
        End Function
    End Class

End Namespace
