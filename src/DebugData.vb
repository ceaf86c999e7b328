''' <summary>
''' The values a log message is formatted with: {0} Text, {1} ErrorCode, {2} Sector, {3} Value,
''' {4} Cluster.
''' </summary>
Public Class DebugData
    Public Text As String = ""
    Public ErrorCode As Integer
    Public Sector As Long
    Public Value As Long
    Public Cluster As UInt32
End Class
