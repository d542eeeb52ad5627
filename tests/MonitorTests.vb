Public Class MonitorTests
    <Fact>
    Public Sub ResponseGivesOneTabSeparatedLinePerRecord()
        ' One record of type 13, a type with no name, whose data shows in hexadecimal.
        Dim b() As Byte = Convert.FromHexString(
            "000084000000000100000000" & "04686F7374056C6F63616C00" & "000D000100000078000301020A")
        Assert.Equal(New String() {"10.0.0.7" & vbTab & "Response" & vbTab & "13" & vbTab & "host.local" & vbTab & "01020A"},
            Monitor.readDatagram(b, "10.0.0.7"))
    End Sub

    <Theory>
    <InlineData("1234AD")>
    <InlineData("000084000000000100000000")>
    Public Sub UnreadableDatagramGivesOneLine(ByVal b As String)
        ' Shorter than the header, and a header that counts a record that is not there.
        Assert.Equal(New String() {"10.0.0.7: packet could not be read"},
            Monitor.readDatagram(Convert.FromHexString(b), "10.0.0.7"))
    End Sub
End Class
