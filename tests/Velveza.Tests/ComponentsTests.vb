Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Every test here drives private members of MainModule through Harness against a fresh server
''' folder. Harness state and the loader's static fields are shared, so these tests rely on the
''' assembly-wide DisableTestParallelization set in SettingsTests.
''' </summary>
Public Class ComponentsTests
    ''' <summary>
    ''' Gives the name under which the loader is expected to cache a component: ComponentsPath
    ''' joined with "1.0.0.", the CRC32 of the server's raw copy and the file name. A file whose
    ''' CRC32 is 12345 becomes 1.0.0.12345.FastReport.dll, so any change to the server file changes
    ''' the expected name.
    ''' </summary>
    Private Shared Function Cached(ByVal FileName As String) As String
        Dim data As Byte() = File.ReadAllBytes(Path.Combine(ServerFolder, FileName))
        Return Path.Combine(SettingsModule.ComponentsPath, "1.0.0." & CRC32(data).ToString() & "." & FileName)
    End Function

    <Fact>
    Public Sub LocalStartFetchesEveryFileThenTakesThemFromComponents()
        ' Reset gives fresh loader settings, and the first pass is expected to fetch every listed
        ' file. Each fetch is reported by a progress text that starts with Загрузка and the file
        ' name.
        Harness.Reset()
        Harness.Connect()
        Dim progress As New List(Of String)
        Assert.True(Harness.LoadComponents(0, progress))
        For Each fn As String In {"VelvezaClient.dll", "VelvezaReportViewer.exe", "FastReport.dll"}
            Assert.Contains(progress, Function(p) p.StartsWith("Загрузка " & fn))
            ' Byte equality with the server's file shows that the fetched file was stored
            ' unchanged under the hashed name.
            Assert.Equal(File.ReadAllBytes(Path.Combine(ServerFolder, fn)), File.ReadAllBytes(Cached(fn)))
        Next
        ' After loading, LoadComponents is expected to have filled the private Client field.
        Assert.NotNull(Harness.GetField("Client"))

        ' A second pass with unchanged server files must find all of them in the cache, so it
        ' reports no progress at all.
        progress.Clear()
        Assert.True(Harness.LoadComponents(0, progress))
        Assert.Empty(progress)
    End Sub

    <Fact>
    Public Sub ChangedHashIsFetchedAgainAndVersionOnlyFileIsKeptByVersion()
        Harness.Reset()
        Harness.Connect()
        Harness.LoadComponents(0, New List(Of String))
        ' The cached name still carries the server's hash, but the three bytes no longer match it.
        ' The next pass is expected to fetch the file again and restore the server's bytes.
        File.WriteAllBytes(Cached("VelvezaClient.dll"), {1, 2, 3})
        ' The renamed viewer keeps 1.0.0 but carries another hash, 5. The test expects the loader
        ' to accept it by version, so the loader neither fetches nor reports the viewer.
        Dim oldViewer As String = Path.Combine(SettingsModule.ComponentsPath, "1.0.0.5.VelvezaReportViewer.exe")
        File.Move(Cached("VelvezaReportViewer.exe"), oldViewer)

        Dim progress As New List(Of String)
        Harness.LoadComponents(0, progress)
        Assert.Equal(File.ReadAllBytes(Path.Combine(ServerFolder, "VelvezaClient.dll")), File.ReadAllBytes(Cached("VelvezaClient.dll")))
        Assert.DoesNotContain(progress, Function(p) p.Contains("VelvezaReportViewer.exe"))
        Assert.False(File.Exists(Cached("VelvezaReportViewer.exe")))
        ' GetDistribFile is expected to return the renamed file rather than the name built from
        ' the server's current hash.
        Assert.Equal(oldViewer, CallPrivate("GetDistribFile", "VelvezaReportViewer.exe"))
    End Sub

    <Fact>
    Public Sub RemoteHostOffersMandatoryThenAdditionalUpdatesThenRestart()
        ' ReadList tests the flags with Contains. Here VelvezaClient.dll is Common and Main, and
        ' FastReport.dll is Compress and MustRestart.
        Harness.Reset("VelvezaClient.dll;Common,Main" & vbLf & "FastReport.dll;Compress,MustRestart")
        Harness.Connect()
        ' Every box gets Yes except the restart notice, which gets Cancel. Seen keeps the texts in
        ' the order in which the boxes appeared.
        Using a As New Answerer(Function(f, t) If(t.StartsWith("После обновления"), DialogResult.Cancel, DialogResult.Yes))
            ' The load runs on the loader's background worker with argument 1. PumpUntil keeps the
            ' message loop running so that Answerer can answer the worker's boxes.
            DirectCast(Harness.GetField("_bgwLoad"), System.ComponentModel.BackgroundWorker).RunWorkerAsync(1)
            Harness.PumpUntil(Function() a.Seen.Count = 3 AndAlso Application.OpenForms.OfType(Of VelvezaClient.ClientForm)().Any())
            Assert.StartsWith("Сервер предлагает загрузить обязательное обновление", a.Seen(0))
            Assert.StartsWith("Сервер предлагает загрузить дополнительные обновления", a.Seen(1))
            Assert.Equal("После обновления требуется перезапуск приложения!", a.Seen(2))
        End Using
        ' The accepted additional update lies in the cache, named by the hash of the uncompressed
        ' server file, even though it was sent gzip-compressed.
        Assert.True(File.Exists(Cached("FastReport.dll")))
        ' Closing this window keeps the next scenario's wait for a ClientForm from being met by a
        ' leftover one.
        Application.OpenForms.OfType(Of VelvezaClient.ClientForm)().First().Close()

        ' A restart that the mandatory update asks for is still asked for after the other files.
        Harness.Reset("VelvezaClient.dll;Common,Main,MustRestart")
        ' Here the mandatory file itself needs a restart. With Cancel on the notice, the run ends
        ' in the Невозможно загрузить приложение! box, and the restart notice must still be the
        ' second box.
        Harness.Connect()
        Using a As New Answerer(Function(f, t) If(t.StartsWith("После обновления"), DialogResult.Cancel, DialogResult.Yes))
            DirectCast(Harness.GetField("_bgwLoad"), System.ComponentModel.BackgroundWorker).RunWorkerAsync(1)
            Harness.PumpUntil(Function() a.Seen.Any(Function(s) s.StartsWith("Невозможно загрузить приложение!")))
            Assert.Equal("После обновления требуется перезапуск приложения!", a.Seen(1))
        End Using

        ' Declining the mandatory update and working on goes on to the other files.
        Harness.Reset("FastReport.dll;Common" & vbLf & "VelvezaClient.dll;Main")
        ' Only the mandatory offer gets No. The third box must be the additional-updates offer,
        ' the client window must open anyway, and FastReport.dll, listed as Common, must end up
        ' uncached.
        Harness.Connect()
        Using a As New Answerer(Function(f, t) If(t.StartsWith("Сервер предлагает загрузить обязательное"), DialogResult.No, DialogResult.Yes))
            DirectCast(Harness.GetField("_bgwLoad"), System.ComponentModel.BackgroundWorker).RunWorkerAsync(1)
            Harness.PumpUntil(Function() a.Seen.Count = 3)
            Assert.StartsWith("Сервер предлагает загрузить дополнительные обновления", a.Seen(2))
            Harness.PumpUntil(Function() Application.OpenForms.OfType(Of VelvezaClient.ClientForm)().Any())
        End Using
        Application.OpenForms.OfType(Of VelvezaClient.ClientForm)().First().Close()
        Assert.False(File.Exists(Cached("FastReport.dll")))
    End Sub

    <Fact>
    Public Sub ResolverAnswersOnlyTheAssemblyOfThatName()
        ' SyneLix.Bars is loaded; SyneLix is neither loaded nor a component.
        AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName("SyneLix.Bars"), Reflection.Emit.AssemblyBuilderAccess.Run)
        ' The requested bare name is a prefix of the loaded dynamic assembly's name. Both handlers
        ' must return Nothing, so a match on the leading part of a name alone is not enough.
        Dim args As New ResolveEventArgs("SyneLix, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null")
        For Each handler As String In {"MyResolveEventHandler", "MyResolveEventHandlerIVelvezaSrv"}
            ' The handlers are private Shared methods of MainModule, invoked with a Nothing
            ' sender.
            Assert.Null(MainModuleType.GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {Nothing, args}))
        Next
    End Sub

    <Fact>
    Public Sub ClientWindowSignsInAgainAndFetchesTheViewerOnDemand()
        Harness.Reset()
        ' The id returned by sign-in is stored in the loader's field, and the client label below
        ' is expected to show user 1.
        Harness.SetField("AutorizedID_USER", Harness.Authorize("", "Administrator/admin"))
        ' Declining the additional updates leaves the viewer uncached, so it has to be fetched on
        ' demand later.
        Using a As New Answerer(Function(f, t) If(t.StartsWith("Сервер предлагает загрузить дополнительные"), DialogResult.No, DialogResult.Yes))
            DirectCast(Harness.GetField("_bgwLoad"), System.ComponentModel.BackgroundWorker).RunWorkerAsync(1)
            Harness.PumpUntil(Function() Application.OpenForms.OfType(Of VelvezaClient.ClientForm)().Any())
        End Using
        Dim frm As VelvezaClient.ClientForm = Application.OpenForms.OfType(Of VelvezaClient.ClientForm)().First()
        Assert.StartsWith("Пользователь: 1", frm.LabelUser.Text)
        Assert.False(MainModule.SplashFrm.Visible)

        ' A fetch that fails closes LoadingForm and gives no file.
        Harness.FetchFails = True
        ' With FetchFails set, each GetClient call on the server throws. Answering LoadingForm
        ' with None leaves it open for the code under test to close.
        Using a As New Answerer(Function(f, t) If(TypeOf f Is LoadingForm, DialogResult.None, DialogResult.Yes))
            Assert.Equal("", CallPrivate("GetDistribFile", "VelvezaReportViewer.exe"))
            Assert.Contains(a.Seen, Function(s) s.StartsWith("В процессе загрузки произошла ошибка!"))
        End Using
        ' Waiting until LoadingForm has closed keeps the next scenario from meeting the old one.
        Harness.PumpUntil(Function() Not Application.OpenForms.OfType(Of LoadingForm)().Any())
        Harness.FetchFails = False

        ' The file is held back until LoadingForm is seen.
        Harness.FetchGate.Reset()
        ' With the gate reset, GetClient blocks until LoadingForm is seen. ManualResetEvent.Set
        ' returns True, so one condition both releases the fetch and keeps the LoadingForm answer
        ' at None.
        Using a As New Answerer(Function(f, t) If(TypeOf f Is LoadingForm AndAlso Harness.FetchGate.Set(), DialogResult.None, DialogResult.Yes))
            Dim viewer As String = CStr(CallPrivate("GetDistribFile", "VelvezaReportViewer.exe"))
            Assert.Equal(Cached("VelvezaReportViewer.exe"), viewer)
            Assert.True(File.Exists(viewer))
            ' The first box is the prompt that the function needs a download, and the second is
            ' LoadingForm's title.
            Assert.StartsWith("Выполнение функции тербует загрузки", a.Seen(0))
            Assert.Equal("АСКУРДЭ - Загрузка", a.Seen(1))

            ' A saved hash of admin lets Autorize sign in from the masked "***". User 1 is still
            ' active from the earlier sign-in, so the active-session prompt appears and is
            ' answered Yes.
            MainModule.MainSetting.SavePassword = True
            MainModule.MainSetting.UserPassword = Convert.ToBase64String(HashPassword("admin".ToCharArray()))
            Dim client2 As IClient2 = DirectCast(Harness.GetField("Client2"), IClient2)
            Assert.Equal(1, client2.Autorize("", "***"))
            Assert.StartsWith("Учётная запись активна!", a.Seen(2))
        End Using
        frm.Close()
    End Sub
End Class
