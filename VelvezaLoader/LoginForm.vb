Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Printing
Imports IVelvezaSrv

Friend Class LoginForm

    Private Declare Auto Function AnimateWindow Lib "user32.dll" _
     (ByVal hwand As IntPtr, ByVal dwTime As Integer, ByVal dwFlags As Integer) As Integer

    ' выполняет анимацию окна в течение заданного времени
    Private Const AW_HIDE = &H10000 ' прячет окно; по умолчанию показывает
    Private Const AW_ACTIVATE = &H20000 ' активизирует окно; иначе показывает
    Private Const AW_HOR_POSITIVE = &H1 ' слева направо; по умолчанию справа налево
    Private Const AW_HOR_NEGATIVE = &H2 ' справа налево; по умолчанию слева направо
    Private Const AW_VER_POSITIVE = &H4 ' сверху вниз; по умолчанию снизу вверх
    Private Const AW_VER_NEGATIVE = &H8 ' снизу вверх; по умолчанию сверху вниз
    Private Const AW_SLIDE = &H40000 ' использует слайдовую анимацию; по умолчанию использует рулетовую
    Private Const AW_BLEND = &H80000 ' использует анимацию проявления
    Private Const AW_CENTER = &H10 ' использует центр окна

    Private mPassword() As Byte
    '
    ' логин
    Public Property Login() As String
        Get
            ' The value is trimmed, so it may differ from what was assigned.
            Return txtLogin.Text.Trim()
        End Get
        Set(ByVal Value As String)
            txtLogin.Text = Value
        End Set
    End Property
    '
    ' пароль
    Public Property Password() As Byte()
        Get
            Return mPassword
        End Get
        Set(ByVal Value As Byte())
            mPassword = Value
            If Value Is Nothing OrElse Value.Length = 0 Then
                txtPassword.Text = ""
            Else
                ' The box shows only a mask. mPassword keeps the assigned hash until the user
                ' edits the box, which replaces it with a hash of whatever the box then holds.
                txtPassword.Text = "**********"
            End If
        End Set
    End Property
    '
    ' Сохранить пароль
    Public Property SavePassword() As Boolean
        Get
            Return Me.SaveCheckBox.Checked
        End Get
        Set(ByVal Value As Boolean)
            Me.SaveCheckBox.Checked = Value
        End Set
    End Property
    '
    ' Разрешено ли вводить логин
    Public Property LoginEnable() As Boolean
        Get
            Return txtLogin.Enabled
        End Get
        Set(ByVal Value As Boolean)
            txtLogin.Enabled = Value
        End Set
    End Property

    '
    ' Символ имени Хоста
    Public Property Host() As String
        Get
            Return LabelHost.Text.Trim()
        End Get
        Set(ByVal Value As String)
            LabelHost.Text = Value
        End Set
    End Property

    '
    ' Устанавливает фокус на форме
    Private Sub SetFormFocus()
        ' Focus goes to the first empty field, or to the OK button when both are filled.
        If txtLogin.Text = "" Then
            txtLogin.Focus()
        ElseIf txtPassword.Text = "" Then
            txtPassword.Focus()
        Else
            cmdLogOk.Focus()
        End If
        Activate()
    End Sub

    '
    ' При получении фокуса устанавливаем фокус на нужном элементе
    Private Sub LoginForm_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        SetFormFocus()
    End Sub

    '
    ' Задание пароля
    Private Sub txtPassword_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyUp
        ' задаем пароль
        If txtPassword.Modified Then SetPassword()
    End Sub

    '
    ' обновление пароля
    Friend Sub SetPassword()
        ' Runs on every KeyUp that follows an edit of the password box, so mPassword follows the
        ' box text rather than being read once on OK.
        mPassword = HashPassword(txtPassword.Text.ToCharArray())
    End Sub

    '
    ' Если изменяется логин, то сбрасываем пароль
    Private Sub txtLogin_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogin.TextChanged
        ' Changing the login clears the password box, rehashes the now empty text and unchecks
        ' saving. So callers must set Login before Password, or the stored hash is lost.
        txtPassword.Text = ""
        SetPassword()
        SaveCheckBox.Checked = False
    End Sub

    '
    ' При нажатии на кнопку выбора сервера
    Private Sub ButtonServer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonServer.Click
        Using frmOpt As New OptionsForm
            frmOpt.TopMost = True
            Dim result As System.Windows.Forms.DialogResult = frmOpt.ShowDialog()
            '
            ' при изменении параметров сервера нужно произвести перезапуск
            If result = Windows.Forms.DialogResult.Retry Then
                SplashFrm.SetStatusInfo("Перезапуск приложения...")
                System.Diagnostics.Process.Start(Application.ExecutablePath)
                Application.Exit()
            End If
        End Using
    End Sub

    '
    ' При загрузки формы анимируем его
    Private Sub LoginForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AnimateWindow(Handle, 500, AW_BLEND Or AW_ACTIVATE)
        Refresh()
        Activate()
        Me.Focus()
    End Sub

    Private Sub LoginForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not e.Cancel Then
            ' Skipped when an earlier handler cancelled the close. A confirmed sign-in fades out
            ' in 100 ms, any other close in 500 ms.
            AnimateWindow(Handle, If(DialogResult = Windows.Forms.DialogResult.OK, 100, 500), AW_BLEND Or AW_HIDE)
        End If
    End Sub

    Public Delegate Function ShowDialogCallback() As DialogResult
    Public Overloads Function ShowDialog() As DialogResult
        ' если обращение из другого потока
        If InvokeRequired Then
            ' The delegate targets this same overload, which runs on the UI thread where
            ' InvokeRequired is false. Invoke blocks the calling thread until the dialog closes.
            Dim d As New ShowDialogCallback(AddressOf ShowDialog)
            '
            ' вызов с прерываниме нити
            Return Invoke(d)
        End If
        Return MyBase.ShowDialog()
    End Function
    Public Delegate Function ShowDialog2Callback(ByVal window As IWin32Window) As DialogResult
    Public Overloads Function ShowDialog(ByVal window As IWin32Window) As DialogResult
        ' если обращение из другого потока
        If InvokeRequired Then
            Dim d As New ShowDialog2Callback(AddressOf ShowDialog)
            '
            ' вызов с прерываниме нити
            Return Invoke(d, window)
        End If
        Return MyBase.ShowDialog(window)
    End Function

#If DEBUG Then
    Private Sub LoginForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyPreview on the form lets this handler see F5 from any control. Login is set first
        ' because setting it clears the password.
        If e.KeyCode = Windows.Forms.Keys.F5 Then
            Login = "Administrator"
            txtPassword.Text = "admin"
            SetPassword()
            SavePassword = True
        End If
    End Sub
#End If
End Class
