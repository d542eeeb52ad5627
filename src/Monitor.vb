''' <summary>
''' Listens for Bonjour (multicast DNS) traffic and prints one line for each question and record
''' it hears, until Ctrl+C.
''' </summary>
Public Module Monitor
    Sub Main()
        Dim client As New UdpClient()
        client.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        client.Client.Bind(New IPEndPoint(IPAddress.Any, 5353))
        client.JoinMulticastGroup(IPAddress.Parse("224.0.0.251"))
        Console.WriteLine("Listening for Bonjour traffic on UDP port 5353, group 224.0.0.251")
        Do
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Dim b() As Byte = client.Receive(from)
            For Each line As String In readDatagram(b, from.Address.ToString())
                Console.WriteLine(line)
            Next
        Loop
    End Sub

    ''' <summary>
    ''' The step for one datagram: a tab-separated line for each of its questions and records, or
    ''' one line saying that the sender's packet could not be read.
    ''' </summary>
    Public Function readDatagram(ByVal b() As Byte, ByVal sender As String) As List(Of String)
        Dim lines As New List(Of String)
        Try
            For Each p As passPacket In New DNSResponse(b, sender).packets
                lines.Add(String.Join(vbTab, p.IPAddress, p.methodtype, p.recordtype, p.name, p.data))
            Next
        Catch ex As Exception
            Return New List(Of String) From {sender & ": packet could not be read"}
        End Try
        Return lines
    End Function
End Module
