''' <summary>
''' Parses hand-built multicast DNS packets with DNSResponse and compares each entry, flattened to
''' pipe-joined fields, with expected text, for a compressed response and a plain query.
''' </summary>
Public Class DNSResponseTests
    Private Shared Function fields(ByVal b As String) As String()
        Return New DNSResponse(Convert.FromHexString(b), "10.0.0.7").packets.Select(
            Function(p) String.Join("|", p.IPAddress, p.methodtype, p.recordtype, p.name, p.data)).ToArray()
    End Function

    <Fact>
    Public Sub CompressedBonjourResponseGivesEachRecord()
        ' Counts 0, 2, 1, 2 give five records in order; pointer C00C is offset 12, the first name,
        ' C027 is offset 39, printer inside the PTR data, and C043 is offset 67, printer.local
        ' inside the SRV data, whose port 0x0277 is 631.
        Dim b As String =
            "000084000000000200010002" &
            "045F697070045F746370056C6F63616C00" & "000C000100001194000A" & "077072696E746572C00C" &
            "C027" & "00218001000000780010" & "000000000277" & "077072696E746572C016" &
            "C027" & "00108001000011940011" & "09747874766572733D31" & "06706174683D2F" &
            "C043" & "00018001000000780004" & "C0A80114" &
            "C043" & "001C8001000000780010" & "FE800000000000000000000000000001"
        Assert.Equal(New String() {
            "10.0.0.7|Response|PTR|_ipp._tcp.local|printer._ipp._tcp.local",
            "10.0.0.7|Response|SRV|printer._ipp._tcp.local|0 0 631 printer.local",
            "10.0.0.7|Response|TXT|printer._ipp._tcp.local|txtvers=1 path=/",
            "10.0.0.7|Response|A|printer.local|192.168.1.20",
            "10.0.0.7|Response|AAAA|printer.local|fe80::1"}, fields(b))
    End Sub

    <Fact>
    Public Sub QueryGivesItsQuestion()
        ' A query's question carries no data, so the last field is empty.
        Assert.Equal(New String() {"10.0.0.7|Query|PTR|_http._tcp.local|"},
            fields("000000000001000000000000" & "055F68747470045F746370056C6F63616C00" & "000C0001"))
    End Sub
End Class
