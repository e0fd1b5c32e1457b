Imports System.IO
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The loader's state for a test, with the stand-in server on loopback.
''' </summary>
Friend Module Harness
    ''' <summary>
    ''' Both ports stay fixed for the whole run, because StartServer is called only on the first
    ''' Reset and later Resets republish on the same channels.
    ''' </summary>
    Friend Const TcpPort As Integer = 18083
    Friend Const HttpPort As Integer = 18084
    ''' <summary>
    ''' MainModule is looked up by name in the loader assembly, which SettingsModule only serves to
    ''' locate. The tests reach its private members by reflection.
    ''' </summary>
    Friend ReadOnly MainModuleType As Type = GetType(SettingsModule).Assembly.GetType("Velveza.MainModule")
    Friend ServerFolder As String
    ''' <summary>
    ''' Holds the currently published object, so that the next Reset can disconnect it.
    ''' </summary>
    Private Server As VelvezaSrv.VelvezaServer
    ''' <summary>While reset, the server holds every file part back.</summary>
    Friend ReadOnly FetchGate As New Threading.ManualResetEvent(True)
    ''' <summary>While set, the server is not ready, or fails to send a file part.</summary>
    Friend NotReady, FetchFails As Boolean

    ''' <summary>
    ''' Reuses the file handling of VelvezaServer and adds the test switches for readiness and file
    ''' transfer.
    ''' </summary>
    Private Class GatedServer
        Inherits VelvezaSrv.VelvezaServer
        Public Sub New(ByVal Folder As String)
            MyBase.New(Folder)
        End Sub
        Public Overrides Function GetReady() As Boolean
            Return Not NotReady
        End Function
        Public Overrides Function GetClient(ByVal FileName As String, ByVal Part As Integer, ByRef Parts As Integer, ByRef Data As Byte()) As Boolean
            ' Blocks before any part is read for as long as the gate is reset. A test that resets
            ' the gate must set it again, or the fetch waits forever.
            FetchGate.WaitOne()
            ' Throwing makes the remote call fail on the client's side, unlike a False result.
            If FetchFails Then Throw New IOException("The connection was lost.")
            Return MyBase.GetClient(FileName, Part, Parts, Data)
        End Function
    End Class

    Friend Function NewTempFolder() As String
        ' A new GUID folder under the temp path on each call, so separate tests never share
        ' settings or server copies.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "VelvezaTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>A fresh server (no active sessions) over a copy of the built server's data, and fresh loader settings.</summary>
    Friend Sub Reset(Optional ByVal ClientList As String = Nothing)
        Dim bin As String = Path.GetDirectoryName(GetType(Harness).Assembly.Location)
        ' Only the first Reset copies the built server files and starts the channels; later calls
        ' reuse the folder and the ports.
        If Server Is Nothing Then
            ServerFolder = NewTempFolder()
            For Each fn As String In {"Server/users.txt", "Server/Russian.frl", "VelvezaClient.dll", "VelvezaReportViewer.exe", "FastReport.dll"}
                ' Folder parts are dropped, because the server looks up every file by name
                ' directly in its folder.
                File.Copy(Path.Combine(bin, fn), Path.Combine(ServerFolder, Path.GetFileName(fn)))
            Next
            Server = VelvezaSrv.ServerModule.StartServer(ServerFolder, TcpPort, HttpPort)
        End If
        ' Clears the switches a previous test may have left set.
        FetchGate.Set()
        NotReady = False
        FetchFails = False
        ' Unpublishing the old object lets a new one, with an empty ActiveUsers, be marshaled
        ' under the same URI. Sessions from earlier tests therefore vanish.
        RemotingServices.Disconnect(Server)
        Server = New GatedServer(ServerFolder)
        RemotingServices.Marshal(Server, "Velveza/CalberixVelvezaServer")
        ' The built client.lst is restored each time because a test may have overwritten it; a
        ' given ClientList then replaces it.
        File.Copy(Path.Combine(bin, "Server/client.lst"), Path.Combine(ServerFolder, "client.lst"), True)
        If ClientList IsNot Nothing Then File.WriteAllText(Path.Combine(ServerFolder, "client.lst"), ClientList)
        SettingsModule.SettingsPath = NewTempFolder()
        ' The next sign-in has to connect again, and the fresh MainSettings point at the test TCP
        ' port.
        CommonModule.CSRV = Nothing
        MainModule.MainSetting = New MainSettings
        MainModule.MainSetting.ConnectionSettings.Port = TcpPort.ToString()
        ' A new splash form becomes the main form of a new ApplicationContext held in the loader's
        ' field.
        MainModule.SplashFrm = New SplashForm
        SetField("AppContext", New ApplicationContext(MainModule.SplashFrm))
        ' Clearing Client and both resolve dictionaries keeps components from a previous test from
        ' being reused.
        SetField("Client", Nothing)
        DirectCast(GetField("ResolveList"), IDictionary).Clear()
        DirectCast(GetField("ResolveListAll"), IDictionary).Clear()
    End Sub

    Friend Function CallPrivate(ByVal Name As String, ByVal ParamArray Args As Object()) As Object
        ' The overload is chosen by the arguments' runtime types, so no argument may be Nothing.
        Dim types As Type() = Args.Select(Function(a) a.GetType()).ToArray()
        Return MainModuleType.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Static, Nothing, types, Nothing).Invoke(Nothing, Args)
    End Function

    Friend Function GetField(ByVal Name As String) As Object
        Return MainModuleType.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    Friend Sub SetField(ByVal Name As String, ByVal Value As Object)
        MainModuleType.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Value)
    End Sub

    Friend Function LoadComponents(ByVal Action As Integer, ByVal Progress As List(Of String)) As Boolean
        ' Only the text of each progress call is kept.
        Dim args As Object() = {Action, 0, New MainModule.ProgressDelegate(Sub(t, p) Progress.Add(t)), Nothing}
        Return CBool(MainModuleType.GetMethod("LoadComponents", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args))
    End Function

    ''' <summary>Connects to the test server as the loader does after sign-in.</summary>
    Friend Sub Connect()
        CommonModule.CSRV = CommonModule.CreateVelvezaInstance("TCP", "localhost", TcpPort.ToString(), MainModule.MainSetting.ConnectionSettings.URI)
    End Sub

    Friend Sub PumpUntil(ByVal Done As Func(Of Boolean))
        ' Pumps messages for at most 60 seconds so that Answerer can react to modal windows. The
        ' final Assert fails the test on a timeout.
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While Not Done() AndAlso sw.Elapsed.TotalSeconds < 60
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(Done())
    End Sub

    Friend Function Authorize(ByVal ConnectString As String, ByVal LoginString As String) As Integer
        Return CInt(CallPrivate("Authorize", ConnectString, LoginString, False))
    End Function
End Module

''' <summary>
''' Answers the modal windows that the code under test opens, on the test's thread when it is idle
''' and from a timer, and keeps the text of each (a message box's message, else the window's title).
''' </summary>
Friend Class Answerer
    Implements IDisposable
    ''' <summary>
    ''' A Windows Forms timer, so each tick runs on the UI thread that owns the modal windows.
    ''' </summary>
    Private WithEvents Tmr As New Timer With {.Interval = 100}
    Private ReadOnly Answer As Func(Of Form, String, DialogResult)
    ''' <summary>
    ''' Forms already answered. A window still open on the next tick is then neither recorded nor
    ''' answered again.
    ''' </summary>
    Private ReadOnly Handled As New HashSet(Of Form)
    Public ReadOnly Seen As New List(Of String)

    Public Sub New(ByVal Answer As Func(Of Form, String, DialogResult))
        Me.Answer = Answer
        ' Idle also fires while a modal loop waits, so a box can be answered without waiting for a
        ' tick.
        AddHandler Application.Idle, AddressOf Tmr_Tick
        Tmr.Start()
    End Sub

    Private Sub Tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tmr.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal OrElse Not f.Visible OrElse Not Handled.Add(f) Then Continue For
            ' A form of the code under test that keeps its message in msgbox_text is recorded by
            ' that message; any other form is recorded by its title.
            Dim fld As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim text As String = If(fld Is Nothing, f.Text, CStr(fld.GetValue(f)))
            Seen.Add(text)
            ' Any result other than None closes a modal form, while None leaves it open.
            f.DialogResult = Answer(f, text)
        Next
    End Sub

    ''' <summary>
    ''' Must be disposed so that Idle stops calling this instance in later tests.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Application.Idle, AddressOf Tmr_Tick
        Tmr.Dispose()
    End Sub
End Class
