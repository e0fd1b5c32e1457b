''' <summary>
''' Dialog that edits the shared MainSetting.ConnectionSettings. Form_Load snapshots the stored
''' values into the fields and fills the controls. Port validation turns Accept on or off. Accept
''' writes the controls back, rebuilds the Hosts list keyed by extracted host, saves through
''' Settings, and returns Retry when any snapshotted value changed. Test parses the host text and
''' tries a connection without saving anything.
''' </summary>
Friend Class OptionsForm
    ''' <summary>
    ''' These fields are the baseline that ButtonAccept_Click compares against to decide whether the
    ''' connection changed.
    ''' </summary>
    Dim Protocol As String = MainSetting.ConnectionSettings.Protocol
    Dim Host As String = MainSetting.ConnectionSettings.Host
    Dim port As String = MainSetting.ConnectionSettings.Port
    Dim URI As String = MainSetting.ConnectionSettings.URI
    Dim Crypt As Boolean = MainSetting.ConnectionSettings.Crypt
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Re-read on every load, so a reused form instance compares against the current settings
        ' rather than those at construction.
        Protocol = MainSetting.ConnectionSettings.Protocol
        Host = MainSetting.ConnectionSettings.Host
        port = MainSetting.ConnectionSettings.Port
        URI = MainSetting.ConnectionSettings.URI
        Crypt = MainSetting.ConnectionSettings.Crypt
        ComboBoxProtocol.Text = Protocol
        ' Clearing first keeps repeated loads from duplicating entries. RemoveEmptyEntries drops
        ' blanks from input such as "a;;b" or a trailing ";".
        ComboBoxIP.Items.Clear()
        For Each HostIP As String In MainSetting.ConnectionSettings.Hosts.Split(New Char() {";"c}, _
                StringSplitOptions.RemoveEmptyEntries)
            ComboBoxIP.Items.Add(HostIP)
        Next
        ComboBoxIP.Text = Host
        ' Set after the protocol, so a default port written by SelectedIndexChanged, if that event
        ' fires, is replaced by the stored port.
        MaskedTextBoxPort.Text = port
        TextBoxURI.Text = URI
        CheckBoxCrypt.Checked = Crypt
        ' Forces a clean, enabled state whatever TextChanged may have set while the port text was
        ' being assigned.
        InputError.SetError(MaskedTextBoxPort, "")
        ButtonAccept.Enabled = True
    End Sub
   
    Private Sub MaskedTextBoxPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaskedTextBoxPort.TextChanged
        Dim strPort As String = Me.MaskedTextBoxPort.Text
        ' Digits only, then a 0–65535 range check. "8083" passes, while "80.5", "-1" and "70000"
        ' fail and disable Accept. CDbl keeps very long digit strings from overflowing.
        If IsNumeric(strPort) AndAlso strPort.IndexOf(".") < 0 AndAlso strPort.IndexOf("-") < 0 Then
            If CDbl(strPort) >= 0 AndAlso CDbl(strPort) <= 65535 Then
                InputError.SetError(MaskedTextBoxPort, "")
                ButtonAccept.Enabled = True
                Exit Sub
            End If
        End If
        InputError.SetError(MaskedTextBoxPort, "Неправильный номер порта")
        ButtonAccept.Enabled = False
    End Sub

    Private Sub ButtonAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAccept.Click
        MainSetting.ConnectionSettings.Protocol = ComboBoxProtocol.Text.Trim
        MainSetting.ConnectionSettings.Host = ComboBoxIP.Text.Trim
        MainSetting.ConnectionSettings.Port = MaskedTextBoxPort.Text.Trim
        MainSetting.ConnectionSettings.URI = TextBoxURI.Text.Trim
        MainSetting.ConnectionSettings.Crypt = CheckBoxCrypt.Checked
        '
        Dim IPsDict As New Generic.Dictionary(Of String, String)
        For Each hostItem As String In ComboBoxIP.Items
            IPsDict(ExtractHostIP(hostItem)) = hostItem
        Next
        Dim  curentHostIP As string = ExtractHostIP(ComboBoxIP.Text)
        If curentHostIP <> "" Then
            Dim curentHostIpText As String = ComboBoxIP.Text.Trim
            ' A comment is offered only when the trimmed text equals its extracted host and that
            ' host is not already listed. TopMost is lowered so the InputBox can appear above the
            ' form.
            If curentHostIpText = curentHostIP AndAlso (Not IPsDict.ContainsKey(curentHostIP)) Then
                    TopMost = False
                    Dim Comment As String = InputBox("Вы можете ввести комментарий для добавленного сервера " & _
                         curentHostIP, "Ввод комментария").Trim()
                    TopMost = True
                    If Comment <> "" Then
                        curentHostIpText = curentHostIpText & " " & Comment
                    End If
                    ' Stored Host takes the commented text, so it matches the entry added to the
                    ' list.
                    MainSetting.ConnectionSettings.Host = curentHostIpText
            End If
            ' The current text replaces any existing entry for the same host, so editing an
            ' entry's text updates the saved list.
            IPsDict(curentHostIP) = curentHostIpText
        End If
        MainSetting.ConnectionSettings.Hosts = String.Join(";", New List(Of String)(IPsDict.Values).ToArray)
        ' The property setter persists the object through SettingsModule.SaveSettings.
        Settings.MainSettings = MainSetting
        ' Compared against the Form_Load snapshot. A newly commented host also counts as a change,
        ' because Host now carries the comment.
        If Protocol <> MainSetting.ConnectionSettings.Protocol OrElse _
                Host <> MainSetting.ConnectionSettings.Host OrElse _
                port <> MainSetting.ConnectionSettings.Port OrElse _
                URI <> MainSetting.ConnectionSettings.URI OrElse _
                Crypt <> MainSetting.ConnectionSettings.Crypt Then
            DialogResult = Windows.Forms.DialogResult.Retry
        End If
    End Sub

    Private Sub ButtonTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTest.Click
        Try
            Dim strHost As String
            Dim strPort As String
            Dim strProtocol As String = ComboBoxProtocol.Text
            Dim indexAddress As Integer
            Dim indexPort As Integer
            strHost = ExtractHostIP(ComboBoxIP.Text)
            strPort = MaskedTextBoxPort.Text
            indexAddress = strHost.IndexOf("://")
            If indexAddress > 0 Then
                strProtocol = strHost.Substring(0, indexAddress)
                strHost = strHost.Substring(indexAddress + 3)
            End If
            ' Without a scheme, indexAddress is -1 and the search starts at 0. For example,
            ' "srv:8085" gives indexPort 3, host "srv" and port "8085". A leading ":" (index 0) is
            ' ignored.
            indexPort = If(indexAddress > 0, strHost.IndexOf(":"), strHost.IndexOf(":", indexAddress + 1))
            If indexPort > 0 Then
                strPort = strHost.Substring(indexPort + 1)
                strHost = strHost.Substring(0, indexPort)
            End If
            ' A Nothing result and an exception are both reported as connection failures. GetReady
            ' separates a reachable server from one that is ready to work.
            Dim Velveza As IVelvezaSrv = CommonModule.CreateVelvezaInstance(strProtocol, strHost, strPort, TextBoxURI.Text)
            If Velveza Is Nothing Then
                MessageBox.Show("Не удалось соединиться с сервером " & ComboBoxIP.Text & "!", "Ошибка соединения!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ElseIf Velveza.GetReady() Then
                MessageBox.Show("Соединение установлено!", "Выполнено", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Соединение установлено, но сервер к работе не готов!", "Выполнено", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("Не удалось соединиться с сервером " & ComboBoxIP.Text & "!" & vbCr & ex.Message, "Ошибка соединения!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub ComboBoxProtocol_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxProtocol.SelectedIndexChanged
        ' Only "TCP" and "HTTP" reset the port, to 8083 and 8084. The new text then passes through
        ' TextChanged validation.
        Select Case ComboBoxProtocol.Text
            Case "TCP"
                MaskedTextBoxPort.Text = "8083"
            Case "HTTP"
                MaskedTextBoxPort.Text = "8084"
        End Select
    End Sub
End Class
