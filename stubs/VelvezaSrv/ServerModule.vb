' Stand-in for the Velveza server (VelvezaSrv.exe): .NET Remoting on TCP 8083 and HTTP 8084,
' URI Velveza/CalberixVelvezaServer. Its data sit in the Server folder beside it: users.txt
' (id;login;password), client.lst (file;flags: Common, Main, Compress, MustRestart) and the
' files that the list names.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels

Public Module ServerModule
    Public Sub Main()
        StartServer(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Server"), 8083, 8084)
        Console.WriteLine("VelvezaSrv: TCP 8083, HTTP 8084")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Function StartServer(ByVal Folder As String, ByVal TcpPort As Integer, ByVal HttpPort As Integer) As VelvezaServer
        ChannelServices.RegisterChannel(New Tcp.TcpServerChannel("VelvezaSrvTcp", TcpPort), False)
        ChannelServices.RegisterChannel(New Http.HttpServerChannel("VelvezaSrvHttp", HttpPort), False)
        Dim srv As New VelvezaServer(Folder)
        RemotingServices.Marshal(srv, "Velveza/CalberixVelvezaServer")
        Return srv
    End Function
End Module
