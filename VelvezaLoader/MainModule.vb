Imports System.IO
Imports System.Windows.Forms

Friend Module MainModule

	''' <summary>
	''' Runs the message loop. Its MainForm is first the splash form and later the form returned by
	''' the client, so the loop keeps running after the splash is hidden. MessageBoxShow also
	''' marshals calls to the thread that owns this form.
	''' </summary>
	Private AppContext As New ApplicationContext
	Friend MainSetting As MainSettings

	''' <summary>
	''' User id set when authorization completes. A negative value means failure and closes the
	''' application. A non-negative value is passed to Client.Start.
	''' </summary>
	Private AutorizedID_USER As Integer

	Friend SplashFrm As SplashForm
	Private WithEvents bgwAutorize As New System.ComponentModel.BackgroundWorker
	Private WithEvents bgwLoad As New System.ComponentModel.BackgroundWorker
	Private WithEvents bgwLoadOthers As New System.ComponentModel.BackgroundWorker
	''' <summary>
	''' ResolveListAll maps every file name in the server list to its versioned name in the
	''' components folder, even when that file is not present yet. ResolveList holds only files
	''' actually obtained and checked. A key found in the first but not the second triggers an
	''' on-demand load in the resolver and in GetDistribFile.
	''' </summary>
	Private ResolveListAll As New Dictionary(Of String, String)
	Private ResolveList As New Dictionary(Of String, String)
	''' <summary>
	''' Set when a downloaded file is flagged as needing a restart. It is cleared only by actions 0
	''' and 1 in LoadComponents, so a flag raised at action 3 survives until the final check in
	''' bgwLoad_RunWorkerCompleted.
	''' </summary>
	Private MustRestart As Boolean = False
	''' <summary>
	''' Main compares the current domain's friendly name with this value. It tells the outer launch,
	''' which only re-executes the program, from the inner run created by CallDomain.
	''' </summary>
	Private InternalDomainName As String = "InternalDomain"
	''' <summary>
	''' Login passed with /login. It is kept so that later UserLogin calls with an empty login, such
	''' as re-authorization through Client2, reuse it.
	''' </summary>
	Private StartLoginString As String = ""
	''' <summary>
	''' Host string in the form "address optional-name". Connect sets it and ConnectAsync parses it.
	''' The authorization completion handler also reads it to decide which load sequence to use.
	''' </summary>
	Private ConnectHost As String
	''' <summary>
	''' Polled by Connect every 100 ms while the connection thread runs. When it is true, that
	''' thread is aborted and the attempt counts as cancelled.
	''' </summary>
	Friend CancelConnect As Boolean
	''' <summary>
	''' Written by the ConnectAsync thread and rethrown by Connect once that thread has stopped,
	''' which carries the failure back to the waiting thread.
	''' </summary>
	Private ConnectException As Exception
	Private Client As IClient
	Private Client2 As IClient2
	''' <summary>
	''' For these files LoadComponents accepts any existing copy with the required version, taking
	''' the newest by creation time. It also skips the CRC32 check for them.
	''' </summary>
	Private ControlByVersionOnly As String() = New String() {"IVelvezaSrv.dll", "SyneLix.dll", "VelvezaReportViewer.exe", "FastReport.dll", "FastReport.Bars.dll"}


	''' <summary>
	''' Each argument is split on '='. Recognised forms are /u=product, /host=value, /login=value
	''' and a bare /s. The arguments are parsed twice: once in the outer domain and again when
	''' CallDomain re-executes this assembly in the inner domain.
	''' </summary>
	Public Sub Main()
		Dim arguments As String() = Environment.GetCommandLineArgs()
		Dim customHost As String = ""
		Dim startLogin As String = ""

		For Each a As String In arguments
			' Uninstall mode: starts msiexec /x with the given product id and leaves before any
			' domain or UI is created.
			If a.Split("="c)(0).ToLower() = "/u" Then
				Dim idProduct As String = a.Split("="c)(1)
				Dim SystemFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
				Dim ProcStart As New ProcessStartInfo(SystemFolder + "\msiexec.exe", "/x " + idProduct)
				System.Diagnostics.Process.Start(ProcStart)
				Application.Exit()
				Return
			ElseIf a.Split("="c)(0).ToLower() = "/host" Then
				customHost = a.Split("="c)(1)
			ElseIf a.Split("="c)(0).ToLower() = "/login" Then
				startLogin = a.Split("="c)(1)
			ElseIf a.ToLower() = "/s" AndAlso Process.GetProcessesByName("VelvezaSrv").Length = 0 AndAlso AppDomain.CurrentDomain.FriendlyName <> InternalDomainName Then
				Dim ProcStart As New ProcessStartInfo("VelvezaSrv.exe")
				ProcStart.WindowStyle = ProcessWindowStyle.Minimized
				Try
					System.Diagnostics.Process.Start(ProcStart)
				Catch ex As Exception
					MessageBox.Show("Не удалось автоматически запустить приложение сервера!" & vbCrLf & ex.Message, "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				End Try
			End If
		Next a

		' In the outer domain the whole program runs again inside a new domain. CallDomain returns
		' only when that inner run finishes, and the outer Main then simply returns.
		If AppDomain.CurrentDomain.FriendlyName <> InternalDomainName Then
			CallDomain()
			Return
		End If

		Application.EnableVisualStyles()
		Application.DoEvents()

		SplashFrm = New SplashForm
		SplashFrm.Show()

		AppContext.MainForm = SplashFrm

		' Registered before authorization starts, because connecting may need IVelvezaSrv before
		' any components are listed.
		AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf MyResolveEventHandlerIVelvezaSrv

		' Host and login are packed in this fixed order, which bgwAutorize_DoWork reads by index.
		bgwAutorize.RunWorkerAsync(New String() {customHost, startLogin})
		' Blocks until the context's main form closes. Closing the splash before it is replaced
		' therefore ends the application.
		Application.Run(AppContext)
	End Sub

	''' <summary>
	''' Creates a domain with the same application base and runs this executable's entry point in
	''' it. Inside that domain FriendlyName equals InternalDomainName, so Main takes the UI path
	''' there.
	''' </summary>
	Private Sub CallDomain()
		Dim currentDomain As AppDomain = AppDomain.CurrentDomain
		Dim domainSetup As New AppDomainSetup
		domainSetup.ApplicationBase = currentDomain.SetupInformation.ApplicationBase
		domainSetup.PrivateBinPathProbe = ""
		Dim dom As AppDomain = AppDomain.CreateDomain(InternalDomainName, Nothing, domainSetup)
		dom.ExecuteAssembly(Application.ExecutablePath)
	End Sub

	''' <summary>
	''' Runs on a worker thread. Settings live in a folder named after the assembly under the common
	''' application data folder. Defaults are used when none are stored.
	''' </summary>
	Private Sub bgwAutorize_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwAutorize.DoWork
		SettingsModule.SettingsPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), My.Application.Info.AssemblyName)

		MainSetting = Settings.MainSettings
		If MainSetting Is Nothing Then
			MainSetting = New MainSettings
		End If

		Dim CustomHost As String = ""
		Dim LoginString As String = ""

		' Shorter or missing argument arrays leave host and login empty, and Authorize then falls
		' back to the stored settings.
		If e.Argument IsNot Nothing AndAlso TypeOf e.Argument Is String() Then
			Dim arr As String() = DirectCast(e.Argument, String())
			If arr.Length >= 1 Then
				CustomHost = arr(0)
			End If
			If arr.Length >= 2 Then
				LoginString = arr(1)
				StartLoginString = LoginString
			End If
		End If

		e.Result = Authorize(CustomHost, LoginString)
	End Sub

	''' <summary>
	''' Runs on the UI thread. An exception from the worker is shown to the user and treated as
	''' failed authorization (-1).
	''' </summary>
	Private Sub bgwAutorize_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwAutorize.RunWorkerCompleted

		If Not e.Error Is Nothing Then
			MessageBox.Show("В авторизации произошла ошибка! Обратитесь к администратору!" & vbCrLf & e.Error.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
			AutorizedID_USER = -1
		Else
			AutorizedID_USER = CInt(e.Result)
		End If

		' Closing the splash while it is still the context's main form ends Application.Run and so
		' the whole application.
		If AutorizedID_USER < 0 Then
			SplashFrm.SetProgressVisible(True)
			SplashFrm.SetStatusInfo("Закрытие приложения...")
			SplashFrm.Close()
			Return
		End If

		' The component resolver is added only now, because it relies on lists that LoadComponents
		' builds after login.
		AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf MyResolveEventHandler

		Dim Needed As Boolean = (ConnectHost.ToUpper <> "LOCALHOST" AndAlso ConnectHost.ToUpper <> "127.0.0.1" AndAlso ConnectHost.ToUpper.IndexOf("192.168.") <> 0)

		bgwLoad.RunWorkerAsync(If(Needed, 1, 0))
	End Sub

	''' <summary>
	''' Convenience overloads. Both forward to the full Authorize with an empty host, so the
	''' existing connection or the stored settings are used.
	''' </summary>
	Private Function Authorize(ByVal LoginString As String) As Integer
		Return Authorize("", LoginString)
	End Function

	Private Function Authorize(Optional ByVal IgnoreReady As Boolean = False) As Integer
		Return Authorize("", "", IgnoreReady)
	End Function

	''' <summary>
	''' Connects only when CSRV is not set yet, then logs in. Login is attempted only if the server
	''' reports GetReady or the caller passes IgnoreReady. Otherwise -1 is returned.
	''' </summary>
	Private Function Authorize(ByVal ConnectString As String, ByVal LoginString As String, Optional ByVal IgnoreReady As Boolean = False) As Integer

		If CSRV Is Nothing Then
			If Not Connect(ConnectString) Then Return -1
		End If

		If CSRV.GetReady OrElse IgnoreReady Then Return UserLogin(LoginString)

		Return -1
	End Function

	''' <summary>
	''' Retries until a connection succeeds or the user chooses Abort. Abort clears CSRV and returns
	''' False.
	''' </summary>
	Private Function Connect(ByVal ConnectString As String) As Boolean

		While True

			' Holding Shift without Ctrl overrides the settings with TCP on localhost port 8083
			' and ignores any host passed in.
			If My.Computer.Keyboard.ShiftKeyDown AndAlso Not My.Computer.Keyboard.CtrlKeyDown Then
				MainSetting.ConnectionSettings.Protocol = "TCP"
				MainSetting.ConnectionSettings.Host = "localhost"
				MainSetting.ConnectionSettings.Port = "8083"
				ConnectString = ""
			End If

			ConnectHost = If(ConnectString = "", MainSetting.ConnectionSettings.Host, ConnectString)
			Dim hn As String = ExtractHostName(ConnectHost)
			If hn = "" Then
				hn = ExtractHostIP(ConnectHost)
			Else
				hn = "'" & hn & "'"
			End If

			SplashFrm.SetStatusInfo("Соединение с " & hn & " ...", "Выполняется проверка доступа к серверу " & ConnectHost & vbCr & "Для отмены щёлкните мышью или нажмите Escape")

			' The connection runs on its own background thread so this thread can poll
			' CancelConnect. The loop continues while neither the AbortRequested nor the Stopped
			' flag is set in the thread state.
			Try
				ConnectException = Nothing
				CancelConnect = False
				Dim Thr As New Threading.Thread(AddressOf ConnectAsync)
				Thr.IsBackground = True
				Thr.Name = "ConnectAsync"
				Thr.Start()
				Do
					Threading.Thread.Sleep(100)
					If CancelConnect Then
						Thr.Abort()
					End If
				Loop While (Thr.ThreadState And (Threading.ThreadState.AbortRequested Or Threading.ThreadState.Stopped)) <= 0
				If Not ConnectException Is Nothing Then Throw ConnectException
				' No exception and no connection means the thread was aborted, so the attempt is
				' reported as cancelled by the user.
				If CSRV Is Nothing Then Throw New Exception("Отменено пользователем")
				Return True
			Catch ex As Exception
				' Connect runs on the bgwAutorize worker thread, so the dialog goes through
				' MessageBoxShow. Retry simply loops again. Ignore opens the options form; if that
				' form returns Retry, a new instance is started and this one exits.
				Dim res As DialogResult = MessageBoxShow("Не удалось соединиться с сервером " & ConnectHost & "!" & vbCr & ex.Message, "Ошибка соединения!", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
				If res = DialogResult.Abort Then
					Exit While
				ElseIf res = DialogResult.Ignore Then
					Using OptFrm As New OptionsForm
						OptFrm.TopMost = True
						OptFrm.StartPosition = FormStartPosition.CenterScreen
						If OptFrm.ShowDialog() = DialogResult.Retry Then
							SplashFrm.SetStatusInfo("Перезапуск приложения...")
							Process.Start(Application.ExecutablePath)
							Threading.Thread.Sleep(1000)
							Application.Exit()
						End If
					End Using
				End If
			End Try
		End While

		CSRV = Nothing
		Return False
	End Function

	''' <summary>
	''' Starts from the stored login and the Base64-stored password, if saving is enabled. It loops,
	''' with a new login form on each pass, until a user id is obtained or the dialog is cancelled.
	''' </summary>
	Private Function UserLogin(ByVal LoginString As String) As Integer
		Dim User As String = ""
		Dim Pass As Byte() = Nothing
		SetEncryptionMode(MainSetting.ConnectionSettings.Crypt)

		User = MainSetting.UserLogin
		Dim SavePass As Boolean = MainSetting.SavePassword
		If SavePass Then
			Pass = Convert.FromBase64String(MainSetting.UserPassword)
		End If
		If Pass Is Nothing Then Pass = New Byte() {}

		Dim FirstSaveLoginTry As Boolean = False
		Dim Result As Integer = -1

		While CSRV IsNot Nothing
			Using LoginFrm As New LoginForm
				LoginFrm.TopMost = True
				LoginFrm.Login = User
				LoginFrm.Password = Pass
				LoginFrm.SavePassword = SavePass
				LoginFrm.Host = ExtractHostIP(ConnectHost) & vbCrLf & ExtractHostName(ConnectHost)
				SplashFrm.SetStatusInfo("")
				SplashFrm.SetProgressVisible(False)
				' "***" means use the stored credentials without a dialog, unless no password is
				' stored. In that case it becomes an empty login and the dialog is shown.
				If LoginString = "***" AndAlso Pass.Length = 0 Then LoginString = ""

				If LoginString = "" AndAlso StartLoginString <> "" Then LoginString = StartLoginString

				' "user/pass" fills both fields and, on the first pass only, logs in without
				' showing the dialog. A bare "user" prefills the name and clears LoginString, so
				' the dialog appears. After a failed attempt FirstSaveLoginTry forces the dialog.
				If LoginString <> "***" Then
					If LoginString <> "" AndAlso LoginString <> "***" Then
						Dim arr As String() = LoginString.Split("/"c)
						LoginFrm.SavePassword = True
						If arr.Length >= 1 Then
							LoginFrm.Login = arr(0)
						End If
						If arr.Length >= 2 Then
							LoginFrm.txtPassword.Text = arr(1)
							LoginFrm.SetPassword()
							LoginFrm.SavePassword = False
						Else
							LoginString = ""
						End If
					End If

					If LoginString = "" OrElse FirstSaveLoginTry Then
						If LoginFrm.ShowDialog = DialogResult.Cancel Then
							Result = -1
							LoginFrm.Dispose()
							Exit While
						End If
					End If
					User = LoginFrm.Login
					Pass = LoginFrm.Password
					SavePass = LoginFrm.SavePassword
				End If

				FirstSaveLoginTry = True

				SplashFrm.SetStatusInfo("Авторизация пользователя...", "Выполняется проверка введённых данных")
				SplashFrm.SetProgressVisible(True)
				Result = Login(User, Pass)
				' -4 means the account is active elsewhere. After the user confirms, the login is
				' retried with the user name prefixed by a space. A second -4 falls through to the
				' message below.
				If Result = -4 Then
					If MessageBox.Show(LoginFrm, "Учётная запись активна!" & vbCrLf & "Продолжить авторизацию?", "Внимание!", MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning, System.Windows.Forms.MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
						Result = Login(" " & User, Pass)
					End If
				End If
				' Codes -1 to -4 show a message and the loop repeats. Any other value is taken as
				' the user id.
				Select Case Result
					Case -1
						MessageBox.Show(LoginFrm, "Невозможно соединиться!", "Ошибка соединения!", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
					Case -2
						MessageBox.Show(LoginFrm, "Пользователь не существует!", "Ошибка авторизации!", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
					Case -3
						MessageBox.Show(LoginFrm, "Пароль неверен!", "Ошибка авторизации!", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
					Case -4
						MessageBox.Show(LoginFrm, "Учётная запись активна на другом компьютере!" & vbCrLf & "Повторите попытку позднее.", "Ошибка авторизации!", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
					Case Else
						Dim ps As String
						If SavePass Then
							ps = Convert.ToBase64String(Pass)
						Else
							ps = ""
						End If
						' The password is stored as Base64 only when saving is chosen, and as an
						' empty string otherwise. Settings are written back only if login, flag or
						' stored password differ from what was loaded.
						Dim bChanged As Boolean = MainSetting.UserLogin <> User OrElse MainSetting.SavePassword <> SavePass OrElse MainSetting.UserPassword <> ps
						MainSetting.UserLogin = User
						MainSetting.SavePassword = SavePass
						MainSetting.UserPassword = ps
						If bChanged Then
							Settings.MainSettings = MainSetting
						End If
						Exit While
				End Select
			End Using

		End While

		Return Result
	End Function

	Private Sub ConnectAsync()
		Try
			Dim Protocol As String = MainSetting.ConnectionSettings.Protocol
			Dim Host As String = ExtractHostIP(ConnectHost)
			Dim Port As String = MainSetting.ConnectionSettings.Port

			Dim i1 As Integer = Host.IndexOf("://")
			If i1 > 0 Then
				Protocol = Host.Substring(0, i1)
				Host = Host.Substring(i1 + 3)
			End If

			Dim i2 As Integer = Host.IndexOf(":")
			If i2 > 0 Then
				Port = Host.Substring(i2 + 1)
				Host = Host.Substring(0, i2)
			End If

			CSRV = CommonModule.CreateVelvezaInstance(Protocol, Host, Port, MainSetting.ConnectionSettings.URI)
		Catch ex As Exception
			If Not TypeOf ex Is Threading.ThreadAbortException Then
				ConnectException = ex
			End If
		End Try
	End Sub

	''' <summary>
	''' Any failure while setting the encryption flag is ignored, so login continues regardless.
	''' </summary>
	Private Sub SetEncryptionMode(ByVal Enable As Boolean)
		Try
			SetEncryptionModeCore(Enable)
		Catch ex As Exception
		End Try
	End Sub
	Private Sub SetEncryptionModeCore(ByVal Enable As Boolean)
		EncriptionEnable = Enable
	End Sub

	Public Function ExtractHostIP(ByVal s As String) As String
		If s Is Nothing Then Return ""
		s = s.Trim()
		If s = "" Then Return ""
		Dim si As Integer = s.IndexOf(" "c)
		If si < 0 Then
			Return s
		Else
			Return s.Substring(0, si)
		End If
	End Function

	''' <summary>
	''' Returns everything after the first space, e.g. "Main server". An address without a space
	''' gives "".
	''' </summary>
	Public Function ExtractHostName(ByVal s As String) As String
		If s Is Nothing Then Return ""
		s = s.Trim()
		If s = "" Then Return ""
		Dim si As Integer = s.IndexOf(" "c)
		If si < 0 Then
			Return ""
		Else
			Return s.Substring(si + 1)
		End If
	End Function

	''' <summary>
	''' Drives the load sequence on the UI thread. Actions are: 0 for a full load without questions,
	''' 1 to fetch the list, 2 and 3 to check and then download common files, and 4 and 5 to check
	''' and then download the remaining files. Each step starts the next one and returns. Actions 0,
	''' 5 and a declined step 4 fall through to the final start.
	''' </summary>
	Private Sub bgwLoad_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwLoad.RunWorkerCompleted

		If Not e.Error Is Nothing Then
			MessageBox.Show("В процессе запуска произошла ошибка! Попробуйте ещё раз или обратитесь к администратору!" & vbCrLf & e.Error.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
			' A type-load failure shows each inner loader exception separately, because the outer
			' message alone does not name the missing types.
			If TypeOf (e.Error) Is Reflection.ReflectionTypeLoadException Then
				For Each ex As Exception In DirectCast(e.Error, Reflection.ReflectionTypeLoadException).LoaderExceptions
					MessageBox.Show(ex.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Next
			Else
				MessageBox.Show(e.Error.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
			End If
			SplashFrm.SetStatusInfo("Закрытие приложения...")
			SplashFrm.Close()
			Return
		End If

		Dim nStartLoad As Integer = DirectCast(e.Result, Integer())(0)
		Dim nNeedLoad As Integer = DirectCast(e.Result, Integer())(1)

		Select Case nStartLoad
			Case 1
				bgwLoad.RunWorkerAsync(2)
				Return
			Case 2
				If nNeedLoad > 0 Then
					SplashFrm.SetStatusInfo("Загрузка...")
					' Size is shown in KB, rounded. For example, 150000 bytes gives CInt(146.48) =
					' 146. Declining the mandatory update needs a second confirmation, otherwise
					' the application closes.
					If MessageBox.Show("Сервер предлагает загрузить обязательное обновление размером " & CInt(nNeedLoad / 1024.0).ToString & " Кб!" & vbCrLf & "Выполнить загрузку?", "Внимание!", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
						bgwLoad.RunWorkerAsync(3)
						Return
					Else
						If MessageBox.Show("Без обновления некоторые функции могут работать не корректно!" & vbCrLf & "Продолжить работу?", "Внимание!", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
							SplashFrm.SetStatusInfo("Закрытие приложения...")
							SplashFrm.Close()
							Return
						End If
						bgwLoad.RunWorkerAsync(4)
						Return
					End If
				Else
					bgwLoad.RunWorkerAsync(4)
					Return
				End If
			Case 3
				bgwLoad.RunWorkerAsync(4)
				Return
			Case 4
				If nNeedLoad > 0 Then
					SplashFrm.SetStatusInfo("Загрузка...")
					If MessageBox.Show("Сервер предлагает загрузить дополнительные обновления размером " & CInt(nNeedLoad / 1024.0).ToString & " Кб!" & vbCrLf & "Эти обновления могут быть загружены позднее." & vbCrLf & "Выполнить загрузку?", "Внимание!", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
					Else
						bgwLoad.RunWorkerAsync(5)
						Return
					End If
				End If
		End Select

		' If a restart is required and the user presses OK, the application restarts. Cancel
		' continues as if no restart were needed. Client stays Nothing whenever LoadComponents
		' returned before CreateClient.
		If MustRestart AndAlso MessageBox.Show("После обновления требуется перезапуск приложения!", "Внимание!", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK Then
			SplashFrm.SetStatusInfo("Перезапуск приложения...")
			Application.Restart()
		Else
			If Client Is Nothing Then
				MessageBox.Show("Невозможно загрузить приложение! Попробуйте ещё раз или обратитесь к администратору!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
				SplashFrm.SetStatusInfo("Закрытие приложения...")
				SplashFrm.Close()
				Return
			End If
			LoadForms()
		End If
	End Sub

	''' <summary>
	''' The result pairs the action with the missing byte count, so the completion handler knows
	''' which step finished. Progress text goes to the splash form.
	''' </summary>
	Private Sub bgwLoad_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwLoad.DoWork
		Dim NeedLoad As Integer
		LoadComponents(CInt(e.Argument), NeedLoad, AddressOf SplashFrm.SetStatusInfo)
		e.Result = New Integer() {CInt(e.Argument), NeedLoad}
	End Sub

	''' <summary>
	''' The argument is {action, file names, waiter}. The waiter is also stored in a module field so
	''' the completion handler can still release it when the worker fails and no result is
	''' available.
	''' </summary>
	Private Sub bgwLoadOthers_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwLoadOthers.DoWork
		Dim _arguments As Object() = DirectCast(e.Argument, Object())
		LoadOthersWaiter = DirectCast(_arguments(2), Threading.ManualResetEvent)
		Dim NeedLoad As Integer
		LoadComponents(CInt(_arguments(0)), NeedLoad, Nothing, DirectCast(_arguments(1), String()))
		e.Result = New Object() {_arguments, NeedLoad}
	End Sub

	Public Delegate Sub ProgressDelegate(ByVal s As String, ByVal percent As Integer)

	Private fi As FileInfo()
	''' <summary>
	''' Checks or fetches the components listed by the server. The list in fi is fetched only by
	''' actions 0 and 1, and later actions, including on-demand loads, reuse it. Files limits the
	''' work to the named entries. Returns False as soon as a file cannot be obtained, and the
	''' remaining entries are skipped.
	''' </summary>
	Private Function LoadComponents(ByVal Action As Integer, ByRef NeedLoad As Integer, ByVal progress As ProgressDelegate, Optional ByVal Files As String() = Nothing) As Boolean
		If Action = 0 OrElse Action = 1 Then
			'Шаги 2-5 продолжают ту же загрузку: перезапуск, нужный после шага 3, не сбрасываем
			MustRestart = False
			fi = CSRV.GetClientList("Start")
		End If
		If Action = 1 Then Return True

		' NeedLoad adds up the Length of every file that check-only actions 2 and 4 find missing.
		NeedLoad = 0

		If Not Directory.Exists(ComponentsPath) Then
			Directory.CreateDirectory(ComponentsPath)
		End If

		Dim bErrWrite As Boolean

		Dim PrimaryAssemblyName As String
		For Each fl As FileInfo In fi
			If Files Is Nothing OrElse Array.IndexOf(Files, fl.FileName) >= 0 Then
				' Actions 2 and 3 handle only common files, and 4 and 5 only the others. Actions 0
				' and 1 take every file.
				If (Action = 2 OrElse Action = 3) AndAlso Not fl.Common Then Continue For
				If (Action = 4 OrElse Action = 5) AndAlso fl.Common Then Continue For

				Dim VersionedFileName As String = ""
				If Array.IndexOf(ControlByVersionOnly, fl.FileName) >= 0 Then
					'Ищем все файлы с этой версией среди имеющихся
					Dim ttm As Date = Date.MinValue
					For Each fn As String In Directory.GetFiles(ComponentsPath, fl.Version & ".*." & fl.FileName)
						Dim tm As Date = File.GetCreationTime(IO.Path.Combine(ComponentsPath, fn))
						If tm > ttm Then
							ttm = tm
							VersionedFileName = fn
						End If
					Next
				End If
				If VersionedFileName = "" Then
					VersionedFileName = If(fl.Version = "", "", fl.Version & ".") & fl.Hash & "." & fl.FileName
				End If

				' Recorded even when the file is absent, so the resolver and GetDistribFile can
				' load it on demand later.
				ResolveListAll(fl.FileName) = VersionedFileName
				'Пробуем загрузить нужный файл из папки Components
				Dim fc As Byte() = SettingsModule.LoadComponent(VersionedFileName)
				If fc Is Nothing Then
					'Пробуем загрузить нужный файл из папки запуска
					fc = SettingsModule.LoadFile(My.Application.Info.DirectoryPath, fl.FileName)
					If Not fc Is Nothing Then
						' A copy in the startup folder is accepted only if its three-part assembly
						' version matches. At action 2 its full name must also contain the fixed
						' public key token. Unversioned files must match the CRC32 hash instead.
						' An accepted copy is saved under the versioned name.
						If fl.Version <> "" Then
							Try
								Dim asn As System.Reflection.AssemblyName = System.Reflection.AssemblyName.GetAssemblyName(IO.Path.Combine(My.Application.Info.DirectoryPath, fl.FileName))
								If fl.Version <> asn.Version.ToString(3) Then
									fc = Nothing
								End If
								If Action = 2 AndAlso Not asn.FullName.Contains("PublicKeyToken=0cbf008f30b7a179") Then
									fc = Nothing
								End If
							Catch ex As Exception
								fc = Nothing
							End Try
						Else
							If fl.Hash <> CRC32(fc).ToString Then
								fc = Nothing
							End If
						End If
					End If
					If Not fc Is Nothing Then
						Try
							SettingsModule.SaveComponent(VersionedFileName, fc)
						Catch ex As Exception
							If Not bErrWrite Then
								MessageBox.Show(ex.Message, "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Error)
								bErrWrite = True
							End If
						End Try
					End If
				End If
				' Versioned files are checked against their CRC32 hash as well, except those
				' controlled by version only.
				If Not fc Is Nothing AndAlso fl.Version <> "" AndAlso fl.Hash <> "" AndAlso Array.IndexOf(ControlByVersionOnly, fl.FileName) < 0 Then
					If fl.Hash <> CRC32(fc).ToString Then
						fc = Nothing
					End If
				End If
				If fc Is Nothing Then
					' Check-only actions count the missing size and move on without downloading.
					If Action = 2 OrElse Action = 4 Then
						NeedLoad += fl.Length
						Continue For
					Else
						fc = New Byte() {}
						'Грузим компонентик
						Dim nOffset As Integer
						' Requests pieces numbered from 1, passing nTotal with each call, and
						' appends each piece until nCurrent exceeds nTotal. For example, piece 3
						' of 12 shows CInt(3/12*100) = 25%. Any failed piece discards the whole
						' file.
						Dim nTotal As Integer = 1000
						Dim nCurrent As Integer = 1
						Dim [partial] As Byte()
						While True
							If Not progress Is Nothing Then
								Dim pp As Integer = CInt(nCurrent / nTotal * 100)
								progress("Загрузка " & fl.FileName & " " & pp.ToString & "%...", pp)
							End If

							If Not CSRV.GetClient(fl.FileName, nCurrent, nTotal, [partial]) Then
								fc = Nothing
								Exit While
							Else
								nOffset = fc.Length
								Array.Resize(fc, nOffset + [partial].Length)
								Array.Copy([partial], 0, fc, nOffset, [partial].Length)
								nCurrent += 1
								If nCurrent <= nTotal Then Continue While
							End If
							Exit While
						End While

						If Not fc Is Nothing Then
							' Compressed downloads are unpacked before saving. A write error is
							' shown only once per call.
							If fl.Compress Then fc = GZipDecompress(fc)
							Try
								SettingsModule.SaveComponent(VersionedFileName, fc)
							Catch ex As Exception
								If Not bErrWrite Then
									MessageBox.Show(ex.Message, "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Error)
									bErrWrite = True
								End If
							End Try
							If fl.MustRestart Then
								MustRestart = True
							End If
						End If
					End If
				End If

				If fc Is Nothing Then
					Return False
				Else
					' Only files that were actually obtained become resolvable. The file flagged
					' Main supplies the assembly name that CreateClient loads.
					ResolveList(fl.FileName) = VersionedFileName
					If fl.Main Then
						PrimaryAssemblyName = fl.AssemblyName
					End If
				End If
			End If
		Next fl

		' While anything is still missing, a restart is pending or no main assembly is flagged,
		' the client is not created.
		If NeedLoad Then Return True

		'Подгружаем основную сборку
		If PrimaryAssemblyName = "" OrElse MustRestart Then Return True

		Return CreateClient(PrimaryAssemblyName)
	End Function

	''' <summary>
	''' Loading by name goes through the resolvers, which supply bytes from the components folder.
	''' The first type implementing IClient, matched by interface name, is created through its
	''' parameterless constructor. An IClient2 implementation is optional.
	''' </summary>
	Private Function CreateClient(ByVal StartAssemblyName As String) As Boolean
		If StartAssemblyName = "" Then Return True
		Dim StartAssembly As System.Reflection.Assembly = System.Reflection.Assembly.Load(StartAssemblyName)
		Dim ClientType As Type
		For Each lt As Type In StartAssembly.GetTypes
			If lt.GetInterface(GetType(IClient).Name) IsNot Nothing Then
				ClientType = lt
				Exit For
			End If
		Next
		Client = DirectCast(Activator.CreateInstance(ClientType), IClient)

		CreateClient2(StartAssembly)
		Return True
	End Function

	''' <summary>
	''' Client2 stays Nothing when the assembly has no IClient2 type, and LoadForms2 then skips it.
	''' </summary>
	Private Function CreateClient2(ByVal a As System.Reflection.Assembly) As Boolean
		Dim ClientType As Type
		For Each lt As Type In a.GetTypes
			If lt.GetInterface(GetType(IClient2).Name) IsNot Nothing Then
				ClientType = lt
				Exit For
			End If
		Next
		If ClientType IsNot Nothing Then
			Client2 = DirectCast(Activator.CreateInstance(ClientType), IClient2)
		End If
		Return True
	End Function

	''' <summary>
	''' Modal form shown while an on-demand download runs. The bgwLoadOthers completion handler
	''' closes it.
	''' </summary>
	Private LoadingFrm As LoadingForm
	Private LoadOthersWaiter As Threading.ManualResetEvent

	''' <summary>
	''' A check (action 4) that finds missing files asks the user. After a yes, it starts action 5
	''' for the same files and waiter, then shows the loading form modally. That worker's
	''' completion, delivered through the modal loop, closes the form and releases the waiter.
	''' </summary>
	Private Sub bgwLoadOthers_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwLoadOthers.RunWorkerCompleted
		If Not e.Error Is Nothing Then
			MessageBox.Show("В процессе загрузки произошла ошибка! Попробуйте ещё раз или обратитесь к администратору!" & vbCrLf & e.Error.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
			'Закрываем окно загрузки и отпускаем ожидающего, как и без ошибки
			If LoadingFrm IsNot Nothing Then
				LoadingFrm.Close()
				LoadingFrm = Nothing
			End If
			LoadOthersWaiter.Set()
			Return
		End If

		Dim _arguments As Object() = DirectCast(DirectCast(e.Result, Object())(0), Object())
		Dim Action As Integer = CInt(_arguments(0))
		Dim Files As String() = DirectCast(_arguments(1), String())
		Dim Waiter As Threading.ManualResetEvent = DirectCast(_arguments(2), Threading.ManualResetEvent)
		Dim NeedLoad As Integer = CInt(DirectCast(e.Result, Object())(1))

		Select Case Action
			Case 4
				If NeedLoad > 0 Then
					If MessageBox.Show("Выполнение функции тербует загрузки с сервера дополнительных файлов размером " & CInt(NeedLoad / 1024.0).ToString & " Кб!" & vbCrLf & "Выполнить загрузку?", "Внимание!", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
						LoadingFrm = New LoadingForm
						bgwLoadOthers.RunWorkerAsync(New Object() {5, Files, Waiter})
						LoadingFrm.ShowDialog()
						Return
					End If
				End If
		End Select

		If LoadingFrm IsNot Nothing Then
			LoadingFrm.Close()
			LoadingFrm = Nothing
		End If
		' Releasing the waiter ends the polling loop in MyResolveEventHandler or GetDistribFile.
		Waiter.Set()
	End Sub

	''' <summary>
	''' The client receives the authorized user id and GetDistribFile. Its form becomes the
	''' context's main form before the splash is hidden, so the loop stays alive.
	''' </summary>
	Private Sub LoadForms()
		LoadForms2()
		Dim frm As Form = Client.Start(AutorizedID_USER, AddressOf GetDistribFile)
		AppContext.MainForm = frm
		frm.Show()
		SplashFrm.Hide()
	End Sub

	''' <summary>
	''' Gives the client an Authorize overload matching AsInteger2Delegate, so it can log in again
	''' over the same connection.
	''' </summary>
	Private Function LoadForms2() As Boolean
		If Client2 IsNot Nothing Then
			Client2.Autorize = New CommonModule.AsInteger2Delegate(AddressOf Authorize)
		End If

		Return True
	End Function

	''' <summary>
	''' Assemblies already loaded are matched by simple name. Otherwise the name is looked up in the
	''' server list without its extension. A listed file not yet obtained is loaded on demand with
	''' action 4 while messages are pumped every 200 ms, so the UI-thread completion handlers can
	''' run.
	''' </summary>
	Private Function MyResolveEventHandler(ByVal sender As Object, ByVal args As ResolveEventArgs) As System.Reflection.Assembly
		Dim argname As New Reflection.AssemblyName(args.Name)

		Dim arrAsm As Reflection.Assembly() = AppDomain.CurrentDomain.GetAssemblies()
		For Each aa As Reflection.Assembly In arrAsm
			If aa.GetName().Name = argname.Name Then
				Return aa
			End If
		Next aa

		For Each lk As KeyValuePair(Of String, String) In ResolveListAll
			If Path.GetFileNameWithoutExtension(lk.Key) = argname.Name Then
				If Not ResolveList.ContainsKey(lk.Key) AndAlso Not bgwLoadOthers.IsBusy Then
					Dim Waiter As New Threading.ManualResetEvent(False)
					bgwLoadOthers.RunWorkerAsync(New Object() {4, New String() {lk.Key}, Waiter})
					While Not Waiter.WaitOne(200, False)
						Application.DoEvents()
					End While
				End If
				If ResolveList.ContainsKey(lk.Key) Then
					' FastReport files are loaded from their path on disk, and the others from
					' bytes. An assembly loaded from bytes is returned only if its full name
					' contains the fixed public key token.
					If lk.Key.ToUpper.Contains("FastReport".ToUpper) Then
						Return System.Reflection.Assembly.LoadFile(Path.Combine(ComponentsPath, lk.Value))
					Else
						Dim fc As Byte() = SettingsModule.LoadComponent(lk.Value)
						If Not fc Is Nothing Then
							Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.Load(fc, Nothing, AppDomain.CurrentDomain.Evidence)
							If Not ass.FullName.Contains("PublicKeyToken=0cbf008f30b7a179") Then
								Return Nothing
							End If
							Return ass
						End If
					End If
				Else
					Return Nothing
				End If
			End If
		Next lk

		Return Nothing
	End Function


	''' <summary>
	''' Used before login. It picks the highest-versioned "&lt;version&gt;.IVelvezaSrv.dll" in the
	''' components folder and otherwise falls back to the copy in the startup folder.
	''' </summary>
	Private Function MyResolveEventHandlerIVelvezaSrv(ByVal sender As Object, ByVal args As ResolveEventArgs) As System.Reflection.Assembly
		Dim argname As New Reflection.AssemblyName(args.Name)

		Dim arrAsm As Reflection.Assembly() = AppDomain.CurrentDomain.GetAssemblies()
		For Each aa As Reflection.Assembly In arrAsm
			If aa.GetName().Name = argname.Name Then
				Return aa
			End If
		Next aa

		Dim asm As Reflection.Assembly
		If argname.Name.Contains("IVelvezaSrv") Then
			Dim DirCommonAppData As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), My.Application.Info.AssemblyName)
			Dim DirComponents As String = Path.Combine(DirCommonAppData, "Components")
			If Directory.Exists(DirComponents) Then
				Dim Data As Byte() = Nothing
				Dim FileNameMask As String = "IVelvezaSrv.dll"
				Dim foundFN As String = ""
				Dim foundVer As New Version

				For Each fn As String In IO.Directory.GetFiles(DirComponents, "*." & FileNameMask)
					Try
						' The name minus the suffix is parsed as a Version. For example,
						' "1.4.2.IVelvezaSrv.dll" gives 1.4.2. A prefix that does not parse shows
						' the error message and that file is skipped. foundVer starts at 0.0, so
						' any parsed version replaces it.
						Dim fnVer As New Version(IO.Path.GetFileName(fn).ToUpper().Replace(("." & FileNameMask).ToUpper(), ""))
						If foundVer < fnVer Then
							foundVer = fnVer
							foundFN = fn
						End If
					Catch ex As Exception
						MessageBox.Show("Ошибка доступа к папке " & DirComponents & vbCr & ex.Message, "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Error)
					End Try
				Next fn

				If File.Exists(foundFN) Then
					Using fs As New FileStream(foundFN, FileMode.Open, FileAccess.Read)
						System.Array.Resize(Data, CType(fs.Length, Integer))
						fs.Read(Data, 0, Data.Length)
					End Using
					Return System.Reflection.Assembly.Load(Data, Nothing, AppDomain.CurrentDomain.Evidence)
				End If
			End If

			Dim pa As String = Path.Combine(My.Application.Info.DirectoryPath, "IVelvezaSrv.dll")
			Try
				asm = System.Reflection.Assembly.LoadFrom(pa, AppDomain.CurrentDomain.Evidence)
			Catch ex As Exception
				Return Nothing
			End Try
			Return asm
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Callback given to the client. It returns the full path of a listed component and downloads
	''' it on demand as the resolver does. It returns "" when the name is unknown, the user
	''' declines, or another on-demand load is running.
	''' </summary>
	Private Function GetDistribFile(ByVal filename As String) As String
		If Not ResolveList.ContainsKey(filename) AndAlso ResolveListAll.ContainsKey(filename) AndAlso Not bgwLoadOthers.IsBusy Then
			Dim Waiter As New Threading.ManualResetEvent(False)
			bgwLoadOthers.RunWorkerAsync(New Object() {4, New String() {filename}, Waiter})
			While Not Waiter.WaitOne(200, False)
				Application.DoEvents()
			End While
		End If

		If ResolveList.ContainsKey(filename) Then
			Return Path.Combine(SettingsModule.ComponentsPath, ResolveList(filename))
		End If

		Return ""
	End Function

	Public Delegate Function ShowMessageBoxCallback(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton) As DialogResult

	''' <summary>
	''' Invokes itself on the thread that owns the current main form and blocks until the user
	''' answers. Connect can therefore show dialogs from the worker thread.
	''' </summary>
	Private Function MessageBoxShow(ByVal text As String, Optional ByVal caption As String = "", Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.None, Optional ByVal defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
		If AppContext.MainForm.InvokeRequired Then
			Dim sc As New ShowMessageBoxCallback(AddressOf MessageBoxShow)
			Return CType(AppContext.MainForm.Invoke(sc, New Object() {text, caption, buttons, icon, defaultButton}), DialogResult)
		Else
			Return MessageBox.Show(text, caption, buttons, icon, defaultButton)
		End If
	End Function

End Module
