''' <summary>
''' Holds five public string fields with no logic; each stays Nothing until assigned.
''' </summary>
Public Class passPacket

    Public IPAddress As String
    Public methodtype As String
    Public recordtype As String
    Public name As String
    Public data As String


End Class
