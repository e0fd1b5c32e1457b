Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.Remoting.Channels

Public Module CommonModule
    ''' <summary>
    ''' Login calls the server through this proxy, so it must be set first; while it is Nothing the
    ''' call throws, and Login turns that into -1.
    ''' </summary>
    Public CSRV As IVelvezaSrv
    Public EncriptionEnable As Boolean

    Public Delegate Function AsInteger2Delegate(ByVal ConnectString As String, ByVal LoginString As String) As Integer
    Public Delegate Function AsString1Delegate(ByVal s As String) As String

    ''' <summary>
    ''' Создаёт прокси сервера и проверяет, что сервер отвечает.
    ''' </summary>
    Public Function CreateVelvezaInstance(ByVal Protocol As String, ByVal Host As String, ByVal Port As String, ByVal URI As String) As IVelvezaSrv
        ' The name is trimmed and lowered because it is both the channel name looked up below and
        ' the URL scheme, so "HTTP" and " http" match the default "http" client channel; any other
        ' value gets a TCP channel.
        Protocol = Protocol.Trim.ToLower
        ' Registering a second channel under the same name throws, so the check and the
        ' registration run under one lock.
        SyncLock GetType(CommonModule)
            If ChannelServices.GetChannel(Protocol) Is Nothing Then
                If Protocol = "http" Then
                    ChannelServices.RegisterChannel(New Http.HttpClientChannel(), False)
                Else
                    ChannelServices.RegisterChannel(New Tcp.TcpClientChannel(), False)
                End If
            End If
        End SyncLock
        Dim srv As IVelvezaSrv = DirectCast(Activator.GetObject(GetType(IVelvezaSrv), Protocol & "://" & Host & ":" & Port & "/" & URI), IVelvezaSrv)
        srv.GetReady()
        Return srv
    End Function

    Public Function Login(ByVal User As String, ByVal Pass As Byte()) As Integer
        Try
            Return CSRV.Login(User, Pass)
        Catch ex As Exception
            ' Every failure, remote or local, gives -1, which stays apart from the server's -2, -3
            ' and -4.
            Return -1
        End Try
    End Function

    Public Function HashPassword(ByVal Password As Char()) As Byte()
        Using sha As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            Return sha.ComputeHash(Text.Encoding.UTF8.GetBytes(Password))
        End Using
    End Function

    ''' <summary>
    ''' Стандартный CRC-32 со сброшенным старшим битом (от 0 до Int32.MaxValue).
    ''' </summary>
    Public Function CRC32(ByVal Data As Byte()) As Integer
        ' Reflected polynomial &HEDB88320 with all-ones start and final inversion; for the bytes
        ' of "123456789" the CRC is &HCBF43926, returned as &H4BF43926.
        Dim crc As UInteger = &HFFFFFFFFUI
        For Each b As Byte In Data
            crc = crc Xor b
            For i As Integer = 1 To 8
                crc = If((crc And 1UI) <> 0, (crc >> 1) Xor &HEDB88320UI, crc >> 1)
            Next
        Next
        ' Clearing bit 31 keeps CInt from overflowing on values above Int32.MaxValue.
        Return CInt((Not crc) And &H7FFFFFFFUI)
    End Function

    Public Function GZipDecompress(ByVal Data As Byte()) As Byte()
        ' Data must be a GZip stream, otherwise reading it throws.
        Using src As New GZipStream(New MemoryStream(Data), CompressionMode.Decompress), dst As New MemoryStream
            src.CopyTo(dst)
            Return dst.ToArray()
        End Using
    End Function
End Module
