Imports System.IO
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Windows.Forms

''' <summary>
''' The loader's state for a test, with the stand-in server on loopback.
''' </summary>
Friend Module Harness
    Friend Const TcpPort As Integer = 18083
    Friend Const HttpPort As Integer = 18084
    Friend ReadOnly MainModuleType As Type = GetType(SettingsModule).Assembly.GetType("Velveza.MainModule")
    Friend ServerFolder As String
    Private Server As VelvezaSrv.VelvezaServer

    Friend Function NewTempFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "VelvezaTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>A fresh server (no active sessions) over a copy of the built server's data, and fresh loader settings.</summary>
    Friend Sub Reset(Optional ByVal ClientList As String = Nothing)
        Dim bin As String = Path.GetDirectoryName(GetType(Harness).Assembly.Location)
        If Server Is Nothing Then
            ServerFolder = NewTempFolder()
            For Each fn As String In {"Server/users.txt", "Server/client.lst", "VelvezaClient.dll", "VelvezaReportViewer.exe", "FastReport.dll"}
                File.Copy(Path.Combine(bin, fn), Path.Combine(ServerFolder, Path.GetFileName(fn)))
            Next
            Server = VelvezaSrv.ServerModule.StartServer(ServerFolder, TcpPort, HttpPort)
        Else
            RemotingServices.Disconnect(Server)
            Server = New VelvezaSrv.VelvezaServer(ServerFolder)
            RemotingServices.Marshal(Server, "Velveza/CalberixVelvezaServer")
        End If
        File.Copy(Path.Combine(bin, "Server/client.lst"), Path.Combine(ServerFolder, "client.lst"), True)
        If ClientList IsNot Nothing Then File.WriteAllText(Path.Combine(ServerFolder, "client.lst"), ClientList)
        SettingsModule.SettingsPath = NewTempFolder()
        CommonModule.CSRV = Nothing
        MainModule.MainSetting = New MainSettings
        MainModule.MainSetting.ConnectionSettings.Port = TcpPort.ToString()
        MainModule.SplashFrm = New SplashForm
        SetField("AppContext", New ApplicationContext(MainModule.SplashFrm))
    End Sub

    Friend Function CallPrivate(ByVal Name As String, ByVal ParamArray Args As Object()) As Object
        Dim types As Type() = Args.Select(Function(a) a.GetType()).ToArray()
        Return MainModuleType.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Static, Nothing, types, Nothing).Invoke(Nothing, Args)
    End Function

    Friend Function GetField(ByVal Name As String) As Object
        Return MainModuleType.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    Friend Sub SetField(ByVal Name As String, ByVal Value As Object)
        MainModuleType.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Value)
    End Sub

    Friend Function Authorize(ByVal ConnectString As String, ByVal LoginString As String) As Integer
        Return CInt(CallPrivate("Authorize", ConnectString, LoginString, False))
    End Function
End Module

''' <summary>
''' Answers the modal windows that the code under test opens, from a timer on the test's thread,
''' and keeps the text of each (a message box's message, else the window's title).
''' </summary>
Friend Class Answerer
    Implements IDisposable
    Private WithEvents Tmr As New Timer With {.Interval = 100}
    Private ReadOnly Answer As Func(Of Form, String, DialogResult)
    Private ReadOnly Handled As New HashSet(Of Form)
    Public ReadOnly Seen As New List(Of String)

    Public Sub New(ByVal Answer As Func(Of Form, String, DialogResult))
        Me.Answer = Answer
        Tmr.Start()
    End Sub

    Private Sub Tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tmr.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal OrElse Not f.Visible OrElse Not Handled.Add(f) Then Continue For
            Dim fld As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim text As String = If(fld Is Nothing, f.Text, CStr(fld.GetValue(f)))
            Seen.Add(text)
            f.DialogResult = Answer(f, text)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Tmr.Dispose()
    End Sub
End Class
