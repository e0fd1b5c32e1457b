' Stand-in for the Velveza server: the IVelvezaSrv contract over the files in one folder.
Imports System.IO
Imports System.IO.Compression

Public Class VelvezaServer
    Inherits IVelvezaSrv

    Private Const PartSize As Integer = 65536
    Private ReadOnly Folder As String
    ' One active session per user: it stays until a login whose name starts with a space takes it over.
    Private ReadOnly ActiveUsers As New HashSet(Of Integer)

    Public Sub New(ByVal Folder As String)
        Me.Folder = Folder
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Overrides Function GetReady() As Boolean
        Return True
    End Function

    Public Overrides Function Login(ByVal User As String, ByVal Pass As Byte()) As Integer
        Dim TakeOver As Boolean = User.StartsWith(" ")
        If TakeOver Then User = User.Substring(1)
        For Each line As String In File.ReadAllLines(Path.Combine(Folder, "users.txt"))
            Dim f As String() = line.Split(";"c)
            If f.Length < 3 OrElse Not String.Equals(f(1), User, StringComparison.OrdinalIgnoreCase) Then Continue For
            If Pass Is Nothing OrElse Not HashPassword(f(2).ToCharArray()).SequenceEqual(Pass) Then Return -3
            SyncLock ActiveUsers
                If Not ActiveUsers.Add(CInt(f(0))) AndAlso Not TakeOver Then Return -4
            End SyncLock
            Return CInt(f(0))
        Next
        Return -2
    End Function

    ''' <summary>The entries of client.lst with their flags.</summary>
    Private Function ReadList() As List(Of FileInfo)
        Dim list As New List(Of FileInfo)
        For Each line As String In File.ReadAllLines(Path.Combine(Folder, "client.lst"))
            Dim f As String() = line.Split(";"c)
            If f(0).Trim() = "" Then Continue For
            Dim flags As String = If(f.Length > 1, f(1), "")
            list.Add(New FileInfo With {.FileName = f(0).Trim(), .Version = "", .AssemblyName = "",
                .Common = flags.Contains("Common"), .Main = flags.Contains("Main"),
                .Compress = flags.Contains("Compress"), .MustRestart = flags.Contains("MustRestart")})
        Next
        Return list
    End Function

    Public Overrides Function GetClientList(ByVal Name As String) As FileInfo()
        Dim list As List(Of FileInfo) = ReadList()
        For Each fi As FileInfo In list
            Dim fn As String = Path.Combine(Folder, fi.FileName)
            fi.Hash = CRC32(File.ReadAllBytes(fn)).ToString()
            Try
                Dim an As Reflection.AssemblyName = Reflection.AssemblyName.GetAssemblyName(fn)
                fi.Version = an.Version.ToString(3)
                fi.AssemblyName = an.FullName
            Catch ex As BadImageFormatException
            End Try
            fi.Length = GetData(fi).Length
        Next
        Return list.ToArray()
    End Function

    ''' <summary>The file as it is sent: gzip-compressed when the list says Compress.</summary>
    Private Function GetData(ByVal fi As FileInfo) As Byte()
        Dim data As Byte() = File.ReadAllBytes(Path.Combine(Folder, fi.FileName))
        If Not fi.Compress Then Return data
        Using ms As New MemoryStream
            Using gz As New GZipStream(ms, CompressionMode.Compress)
                gz.Write(data, 0, data.Length)
            End Using
            Return ms.ToArray()
        End Using
    End Function

    Public Overrides Function GetClient(ByVal FileName As String, ByVal Part As Integer, ByRef Parts As Integer, ByRef Data As Byte()) As Boolean
        Dim fi As FileInfo = ReadList().FirstOrDefault(Function(x) x.FileName = FileName)
        If fi Is Nothing Then Return False
        Dim all As Byte() = GetData(fi)
        Parts = Math.Max(1, (all.Length + PartSize - 1) \ PartSize)
        If Part < 1 OrElse Part > Parts Then Return False
        Data = all.Skip((Part - 1) * PartSize).Take(PartSize).ToArray()
        Return True
    End Function
End Class
