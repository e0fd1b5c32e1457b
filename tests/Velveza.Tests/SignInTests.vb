Imports System.Windows.Forms
Imports Xunit

Public Class SignInTests
    <Fact>
    Public Sub ConnectsOverTcpAndHttpAndSignsInFromTheLoginString()
        Harness.Reset()
        ' A host:port string connects over TCP, and Administrator/admin is user 1 in the server's
        ' users.txt.
        Assert.Equal(1, Harness.Authorize("localhost:" & TcpPort, "Administrator/admin"))
        ' Dropping the connection makes the next call connect again, here over HTTP, where
        ' user/user is user 2.
        CommonModule.CSRV = Nothing
        Assert.Equal(2, Harness.Authorize("http://localhost:" & HttpPort, "user/user"))
        Assert.Equal("user", Settings.MainSettings.UserLogin)
    End Sub

    <Fact>
    Public Sub SavedPasswordHashSignsInFromTheMask()
        Harness.Reset()
        ' An empty login string shows LoginForm. The answer types admin, hashes it with
        ' SetPassword and asks to save it.
        Using a As New Answerer(Function(f, t)
                                    Dim lf As LoginForm = DirectCast(f, LoginForm)
                                    lf.txtPassword.Text = "admin"
                                    lf.SetPassword()
                                    lf.SavePassword = True
                                    Return DialogResult.OK
                                End Function)
            Assert.Equal(1, Harness.Authorize("", ""))
        End Using
        Dim saved As MainSettings = Settings.MainSettings
        ' The saved password is the Base64 of HashPassword, the same hash the server compares
        ' against the stored password.
        Assert.Equal(Convert.ToBase64String(HashPassword("admin".ToCharArray())), saved.UserPassword)

        ' A fresh server with the settings saved above, pointed at the test port.
        Harness.Reset()
        MainModule.MainSetting = saved
        saved.ConnectionSettings.Port = TcpPort.ToString()
        Dim mask As String = Nothing
        Using a As New Answerer(Function(f, t)
                                    ' Any second LoginForm is cancelled, so a rejected saved hash
                                    ' would end with a result other than 1.
                                    If mask IsNot Nothing Then Return DialogResult.Cancel
                                    Dim box As TextBox = DirectCast(f, LoginForm).txtPassword
                                    mask = box.Text
                                    ' Tabbing into the box leaves a KeyUp there: the saved hash stays.
                                    GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New KeyEventArgs(Keys.Tab)})
                                    Return DialogResult.OK
                                End Function)
            Assert.Equal(1, Harness.Authorize("", ""))
        End Using
        ' The box shows ten asterisks for the saved hash, though admin has five letters.
        Assert.Equal("**********", mask)
    End Sub

    <Fact>
    Public Sub ServerNotReadyRefusesUnlessReadinessIsIgnored()
        Harness.Reset()
        Harness.NotReady = True
        ' While GetReady gives False, sign-in returns -1.
        Assert.Equal(-1, Harness.Authorize("", "Administrator/admin"))
        MainModule.MainSetting.UserPassword = Convert.ToBase64String(HashPassword("admin".ToCharArray()))
        Using a As New Answerer(Function(f, t) DialogResult.OK)
            ' The overload that takes True ignores readiness and signs in from the saved hash once
            ' LoginForm is answered OK.
            Assert.Equal(1, CInt(Harness.CallPrivate("Authorize", True)))
        End Using
    End Sub

    <Fact>
    Public Sub EachLoginResultShowsItsMessage()
        Harness.Reset()
        Using a As New Answerer(Function(f, t) If(TypeOf f Is LoginForm, DialogResult.Cancel, DialogResult.OK))
            ' The server answers -2 for an unknown user and -3 for a wrong password. Each case
            ' shows its message and then LoginForm again, which is cancelled, so the result is -1.
            Assert.Equal(-1, Harness.Authorize("", "nobody/x"))
            Assert.Equal(-1, Harness.Authorize("", "Administrator/wrong"))
            Assert.Equal(1, Harness.Authorize("", "Administrator/admin"))
            Assert.Equal({"Пользователь не существует!", "Вход в систему", "Пароль неверен!", "Вход в систему"}, a.Seen)
        End Using

        ' The session is active: No keeps it, Yes takes it over.
        Using a As New Answerer(Function(f, t) If(TypeOf f Is LoginForm, DialogResult.Cancel, If(t.StartsWith("Учётная запись активна!"), DialogResult.No, DialogResult.OK)))
            ' User 1 is now active, so the server answers -4. No on the prompt gives the message
            ' about the other computer, then LoginForm, which is cancelled.
            Assert.Equal(-1, Harness.Authorize("", "Administrator/admin"))
            Assert.Equal({"Учётная запись активна!" & vbCrLf & "Продолжить авторизацию?", "Учётная запись активна на другом компьютере!" & vbCrLf & "Повторите попытку позднее.", "Вход в систему"}, a.Seen)
        End Using
        ' Yes to every box takes the active session over and signs in as user 1.
        Using a As New Answerer(Function(f, t) DialogResult.Yes)
            Assert.Equal(1, Harness.Authorize("", "Administrator/admin"))
        End Using
    End Sub
End Class
