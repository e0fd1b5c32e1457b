''' <summary>
''' Serializable connection parameters with defaults; Hosts holds a semicolon-separated host list,
''' and Host holds the selected entry.
''' </summary>
<Serializable()>
Public Class ConnectionSettings
    Public Protocol As String = "TCP"
    Public Host As String = "localhost"
    Public Hosts As String = "localhost"
    Public Port As String = "8083"
    Public URI As String = "Velveza/CalberixVelvezaServer"
    Public Crypt As Boolean = False
End Class
