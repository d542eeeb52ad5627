''' <summary>
''' Wraps the twelve-byte header in network (big-endian) order: bytes 0-1 identifier, 2-3 flags,
''' 4-11 the four section counts. Call clear or load before any property, and keep the array at
''' least twelve bytes long, or the accessors fail.
''' </summary>
Public Class DNSPacketHeader
    Dim contents() As Byte

#Region "Housekeeping Routines"
    ''' <summary>
    ''' An upper bound of 11 gives twelve bytes, all zero, so every field reads as 0.
    ''' </summary>
    Public Sub clear()
        Dim c(11) As Byte
        contents = c
    End Sub

    ''' <summary>
    ''' Returns the live array rather than a copy, so later setter calls change what the caller
    ''' already holds.
    ''' </summary>
    Public Function getBytes() As Byte()
        getBytes = contents
    End Function

    ''' <summary>
    ''' The caller's array is kept by reference, so setters write straight into it.
    ''' </summary>
    Public Sub load(ByVal b() As Byte)
        Me.clear()
        contents = b
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' An identifier assigned by the program that generates any kind of query.  
    ''' This identifier is copied the corresponding reply and can be used by the 
    ''' requester to match up replies to outstanding queries.
    ''' </summary>
    Public Property TransactionID() As UInt16
        Get
            ' High byte first, for example bytes 0x12 and 0x34 give 4660.
            TransactionID = (contents(0) * 256) + contents(1)
        End Get
        Set(ByVal Value As UInt16)
            ' BigEnd and LittleEnd split the value back into the same high-then-low order the
            ' getter reads.
            contents(0) = BigEnd(Value)
            contents(1) = LittleEnd(Value)
        End Set
    End Property

    ''' <summary>
    ''' A one bit field that specifies whether this message is a 
    ''' query (0), or a response (1).
    ''' </summary>
    Public Property MessageType() As UInt16
        Get
            ' Masking keeps only this bit, and dividing by the mask moves it down to 0 or 1, for
            ' example 0x85 gives 1.
            MessageType = (contents(2) And Convert.ToInt32("10000000", 2)) / Convert.ToInt32("10000000", 2)
        End Get
        Set(ByVal Value As UInt16)
            ' Value must be 0 or 1. A larger value spills into neighbouring bits or fails the
            ' conversion back to a byte.
            Value *= Convert.ToInt32("10000000", 2)
            ' The old bit is cleared first because Or alone could never turn it off.
            contents(2) = contents(2) And Convert.ToInt32("01111111", 2)
            contents(2) = contents(2) Or Value
        End Set
    End Property

    ''' <summary>
    ''' A four bit field that specifies kinds of query in this message.
    ''' This value is set by the originator of a query and copied into 
    ''' the response. The values are:
    ''' 0 = Standard Query.
    ''' 1 = Inverse Query. 
    ''' 2 = Server status request
    ''' 3-15 = Reserved.
    ''' </summary>
    Public Property OpCode() As UInt16
        Get
            ' OpCode sits in bits 3 to 6, so dividing by 8 shifts it down, for example 0x28 gives
            ' 5.
            OpCode = (contents(2) And Convert.ToInt32("01111000", 2)) / Convert.ToInt32("00001000", 2)
        End Get
        Set(ByVal Value As UInt16)
            ' Value must be 0 to 15 so that after shifting it stays inside its four bits.
            Value *= Convert.ToInt32("00001000", 2)
            contents(2) = contents(2) And Convert.ToInt32("10000111", 2)
            contents(2) = contents(2) Or Value
        End Set
    End Property

    ''' <summary>
    ''' This bit is valid in responses, and specifies the reply is 
    ''' from an authority for the domain name in the question section.
    ''' </summary>
    Public Property Authoritative() As UInt16
        Get
            Authoritative = (contents(2) And Convert.ToInt32("00000100", 2)) / Convert.ToInt32("00000100", 2)
        End Get
        Set(ByVal Value As UInt16)
            Value *= Convert.ToInt32("00000100", 2)
            contents(2) = contents(2) And Convert.ToInt32("11111011", 2)
            contents(2) = contents(2) Or Value
        End Set
    End Property

    ''' <summary>
    ''' Specifies that this message was truncated due to length 
    ''' greater than that permitted on the transmission channel.
    ''' </summary>
    Public Property Truncated() As UInt16
        Get
            Truncated = (contents(2) And Convert.ToInt32("00000010", 2)) / Convert.ToInt32("00000010", 2)
        End Get
        Set(ByVal Value As UInt16)
            Value *= Convert.ToInt32("00000010", 2)
            contents(2) = contents(2) And Convert.ToInt32("11111101", 2)
            contents(2) = contents(2) Or Value
        End Set
    End Property

    ''' <summary>
    ''' This bit may be set in a query and is copied into the response.  
    ''' If RD is set, it directs the name server to pursue the query 
    ''' recursively.
    ''' </summary>
    Public Property RecursionDesired() As UInt16
        Get
            RecursionDesired = (contents(2) And Convert.ToInt32("00000001", 2)) / Convert.ToInt32("00000001", 2)
        End Get
        Set(ByVal Value As UInt16)
            Value *= Convert.ToInt32("00000001", 2)
            contents(2) = contents(2) And Convert.ToInt32("11111110", 2)
            contents(2) = contents(2) Or Value
        End Set
    End Property

    ''' <summary>
    ''' Denotes whether recursive query support is available in the name 
    ''' server.
    ''' </summary>
    Public Property RecursionAvailable() As UInt16
        Get
            ' The same mask-and-divide pattern as byte 2, here on the second flag byte.
            RecursionAvailable = (contents(3) And Convert.ToInt32("10000000", 2)) / Convert.ToInt32("10000000", 2)
        End Get
        Set(ByVal Value As UInt16)
            Value *= Convert.ToInt32("10000000", 2)
            contents(3) = contents(3) And Convert.ToInt32("01111111", 2)
            contents(3) = contents(3) Or Value
        End Set
    End Property

    ''' <summary>
    ''' Reserved for future use.  Must be zero in all queries and responses.
    ''' </summary>
    Public Property Reserved() As UInt16
        Get
            Reserved = (contents(3) And Convert.ToInt32("01000000", 2)) / Convert.ToInt32("01000000", 2)
        End Get
        Set(ByVal Value As UInt16)
            Value *= Convert.ToInt32("01000000", 2)
            contents(3) = contents(3) And Convert.ToInt32("10111111", 2)
            contents(3) = contents(3) Or Value
        End Set
    End Property

    ''' <summary>
    ''' If set, specifies that all the data in the message has been 
    ''' confirmed by the server.
    ''' </summary>
    Public Property AnswerAuthenticated() As UInt16
        Get
            AnswerAuthenticated = (contents(3) And Convert.ToInt32("00100000", 2)) / Convert.ToInt32("00100000", 2)
        End Get
        Set(ByVal Value As UInt16)
            Value *= Convert.ToInt32("00100000", 2)
            contents(3) = contents(3) And Convert.ToInt32("11011111", 2)
            contents(3) = contents(3) Or Value
        End Set
    End Property

    ''' <summary>
    ''' Reserved (was a no-authenticated server to provide its data without
    ''' checking. Not all servers set this value.
    ''' </summary>
    Public Property NonAuthenticatedData() As UInt16
        Get
            NonAuthenticatedData = (contents(3) And Convert.ToInt32("00010000", 2)) / Convert.ToInt32("00010000", 2)
        End Get
        Set(ByVal Value As UInt16)
            Value *= Convert.ToInt32("00010000", 2)
            contents(3) = contents(3) And Convert.ToInt32("11101111", 2)
            contents(3) = contents(3) Or Value
        End Set
    End Property

    ''' <summary>
    ''' This 4 bit field is set as part of responses. 
    ''' The values have the following interpretation:
    '''  0 - No error condition
    '''  1 - Format error - The name server was 
    '''      unable to interpret the query.
    '''  2 - Server failure - The name server was 
    '''      unable to process this query due to a 
    '''      problem with the name server.
    '''  3 - Name Error -  Specific to authoritative 
    '''      name servers, this code signifies that the 
    '''      domain name does not exist.
    '''  4 - Not implemented - The name server does 
    '''      not support the requested kind of query.
    '''  5 - Refused - The name server refuses to 
    '''      perform the specified operation for policy 
    '''      reasons. 
    ''' </summary>
    Public Property ReplyCode() As UInt16
        Get
            ' Already in the low four bits, so no shift is needed.
            ReplyCode = contents(3) And Convert.ToInt32("00001111", 2)
        End Get
        Set(ByVal Value As UInt16)
            ' Value must be 0 to 15, because it is Or'ed in without a mask.
            contents(3) = contents(3) And Convert.ToInt32("11110000", 2)
            contents(3) = contents(3) Or Value
        End Set
    End Property

    ''' <summary>
    ''' An unsigned 16 bit integer specifying the number of 
    ''' entires in the questions section.
    ''' </summary>
    Public Property Questions() As UInt16
        Get
            ' Each count is a big-endian pair laid out like TransactionID.
            Questions = (contents(4) * 256) + contents(5)
        End Get
        Set(ByVal Value As UInt16)
            contents(4) = BigEnd(Value)
            contents(5) = LittleEnd(Value)
        End Set
    End Property

    ''' <summary>
    ''' An unsigned 16 bit integer specifying the number of 
    ''' resource records in the answer section.
    ''' </summary>
    Public Property AnswerRRs() As UInt16
        Get
            AnswerRRs = (contents(6) * 256) + contents(7)
        End Get
        Set(ByVal Value As UInt16)
            contents(6) = BigEnd(Value)
            contents(7) = LittleEnd(Value)
        End Set
    End Property

    ''' <summary>
    ''' An unsigned 16 bit integer specifying the number of 
    ''' name server resource records in the authority records section.
    ''' </summary>
    Public Property AuthorityRRs() As UInt16
        Get
            AuthorityRRs = (contents(8) * 256) + contents(9)
        End Get
        Set(ByVal Value As UInt16)
            contents(8) = BigEnd(Value)
            contents(9) = LittleEnd(Value)
        End Set
    End Property

    ''' <summary>
    ''' An unsigned 16 bit integer specifying the number of 
    ''' resource records in the additional records section.
    ''' </summary>
    Public Property AdditionalRRs() As UInt16
        Get
            AdditionalRRs = (contents(10) * 256) + contents(11)
        End Get
        Set(ByVal Value As UInt16)
            contents(10) = BigEnd(Value)
            contents(11) = LittleEnd(Value)
        End Set
    End Property

    ''' <summary>
    ''' High byte, for example 4660 gives 18.
    ''' </summary>
    Public Function BigEnd(ByVal Value As UInt16) As Byte
        BigEnd = Math.Floor(Value / 256)
    End Function

    Public Function LittleEnd(ByVal Value As UInt16) As Byte
        ' Low byte is the remainder after the high byte, for example 4660 - 18 * 256 gives 52.
        LittleEnd = Value - (Math.Floor(Value / 256) * 256)
    End Function
#End Region

End Class
