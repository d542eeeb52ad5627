Public Class DNSQuestion
    Public name As String
    Public qtype, qclass As UInt16
End Class

''' <summary>
''' The data field holds the raw record bytes, whose layout depends on qtype.
''' </summary>
Public Class DNSResourceRecord
    Public name As String
    Public qtype, qclass As UInt16
    Public ttl As UInt32
    Public data() As Byte
End Class

''' <summary>
''' Reads one datagram: the header, then its questions and records in order, each turned into
''' a passPacket for the monitor. A datagram cut off before its counts are met throws.
''' </summary>
Public Class DNSResponse
    Public packets As New List(Of passPacket)
    Dim contents() As Byte
    Dim header As New DNSPacketHeader
    Dim sender As String

    Enum RecordType As UInt16
        A = 1
        PTR = 12
        TXT = 16
        AAAA = 28
        SRV = 33
        NSEC = 47
        ANY = 255
    End Enum

#Region "Reading"
    Public Sub New(ByVal b() As Byte, ByVal senderAddress As String)
        contents = b
        sender = senderAddress
        header.load(b)
        Dim position As Integer = 12
        For i As Integer = 1 To header.Questions
            Dim q As New DNSQuestion
            q.name = readName(position)
            q.qtype = readNumber(position, 2)
            q.qclass = readNumber(position, 2)
            addPacket(q.qtype, q.name, "")
        Next
        For i As Integer = 1 To CInt(header.AnswerRRs) + header.AuthorityRRs + header.AdditionalRRs
            Dim r As New DNSResourceRecord
            r.name = readName(position)
            r.qtype = readNumber(position, 2)
            r.qclass = readNumber(position, 2)
            r.ttl = readNumber(position, 4)
            ReDim r.data(readNumber(position, 2) - 1)
            Array.Copy(contents, position, r.data, 0, r.data.Length)
            addPacket(r.qtype, r.name, readData(r, position))
            position += r.data.Length
        Next
    End Sub

    ''' <summary>
    ''' Reads a big-endian number of count bytes and moves position past it.
    ''' </summary>
    Function readNumber(ByRef position As Integer, ByVal count As Integer) As UInt32
        Dim value As UInt32 = 0
        For i As Integer = 1 To count
            value = value * 256 + contents(position)
            position += 1
        Next
        Return value
    End Function

    ''' <summary>
    ''' Reads the dotted name at position, following compression pointers (a length byte whose
    ''' two top bits are set, with the next byte an offset into the datagram), and moves position
    ''' past the name as it stands there.
    ''' </summary>
    Function readName(ByRef position As Integer) As String
        Dim labels As New List(Of String)
        Dim p As Integer = position
        Dim jumped As Boolean = False
        Do While contents(p) <> 0
            If contents(p) >= &HC0 Then
                If Not jumped Then position = p + 2
                jumped = True
                p = (contents(p) And &H3F) * 256 + contents(p + 1)
            Else
                labels.Add(Encoding.UTF8.GetString(contents, p + 1, contents(p)))
                p += contents(p) + 1
            End If
        Loop
        If Not jumped Then position = p + 1
        Return String.Join(".", labels)
    End Function

    ''' <summary>
    ''' The record's data as text; position is where that data starts in the datagram, so that
    ''' names compressed inside it can be followed.
    ''' </summary>
    Function readData(ByVal r As DNSResourceRecord, ByVal position As Integer) As String
        Select Case r.qtype
            Case RecordType.A, RecordType.AAAA
                Return New IPAddress(r.data).ToString()
            Case RecordType.PTR
                Return readName(position)
            Case RecordType.SRV
                Return String.Join(" ", readNumber(position, 2), readNumber(position, 2), readNumber(position, 2), readName(position))
            Case RecordType.TXT
                Dim strings As New List(Of String)
                Dim p As Integer = 0
                Do While p < r.data.Length
                    strings.Add(Encoding.UTF8.GetString(r.data, p + 1, r.data(p)))
                    p += r.data(p) + 1
                Loop
                Return String.Join(" ", strings)
            Case Else
                Return Convert.ToHexString(r.data)
        End Select
    End Function
#End Region

    ''' <summary>
    ''' A type with no name in RecordType shows as its number.
    ''' </summary>
    Sub addPacket(ByVal qtype As UInt16, ByVal name As String, ByVal data As String)
        Dim p As New passPacket
        p.IPAddress = sender
        p.methodtype = If(header.MessageType = 1, "Response", "Query")
        p.recordtype = CType(qtype, RecordType).ToString()
        p.name = name
        p.data = data
        packets.Add(p)
    End Sub
End Class
