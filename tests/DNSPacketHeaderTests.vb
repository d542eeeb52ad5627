''' <summary>
''' Checks that DNSPacketHeader reads every header field from one known twelve-byte array, and that
''' setting the same values through its properties yields exactly those bytes again.
''' </summary>
Public Class DNSPacketHeaderTests
    ' Identifier 0x1234; response, OpCode 5, authoritative, recursion desired; reserved and
    ' non-authenticated bits, reply code 3; counts 1, 2, 3 and 260.
    ReadOnly known() As Byte = {&H12, &H34, &HAD, &H53, 0, 1, 0, 2, 0, 3, 1, 4}

    <Fact>
    Public Sub LoadReadsEachField()
        Dim h As New DNSPacketHeader
        h.load(known)
        ' Byte 0xAD splits from its top bit as 1, 0101, 1, 0, 1 and byte 0x53 as 0, 1, 0, 1, 0011;
        ' 4660 is 0x1234 and 260 is 0x0104, read high byte first.
        Assert.Equal(New Integer() {4660, 1, 5, 1, 0, 1, 0, 1, 0, 1, 3, 1, 2, 3, 260},
            New Integer() {h.TransactionID, h.MessageType, h.OpCode, h.Authoritative, h.Truncated,
                h.RecursionDesired, h.RecursionAvailable, h.Reserved, h.AnswerAuthenticated,
                h.NonAuthenticatedData, h.ReplyCode, h.Questions, h.AnswerRRs, h.AuthorityRRs, h.AdditionalRRs})
    End Sub

    <Fact>
    Public Sub SettersWriteTheSameBytes()
        Dim h As New DNSPacketHeader
        h.clear()
        h.TransactionID = 4660
        h.MessageType = 1
        h.OpCode = 5
        h.Authoritative = 1
        h.Truncated = 0
        h.RecursionDesired = 1
        h.RecursionAvailable = 0
        h.Reserved = 1
        h.AnswerAuthenticated = 0
        h.NonAuthenticatedData = 1
        h.ReplyCode = 3
        h.Questions = 1
        h.AnswerRRs = 2
        h.AuthorityRRs = 3
        h.AdditionalRRs = 260
        ' Any setter that touched bits outside its own field would change the compared bytes.
        Assert.Equal(known, h.getBytes())
    End Sub
End Class
