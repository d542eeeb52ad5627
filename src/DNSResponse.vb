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
