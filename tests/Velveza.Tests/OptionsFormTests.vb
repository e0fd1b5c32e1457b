Imports System.Windows.Forms
Imports Xunit

Public Class OptionsFormTests
    <Fact>
    Public Sub ChecksThePortTestsTheServerAndSavesANewHost()
        Harness.Reset()
        ' Every modal window gets OK, and every text box on it is filled with Резервный, which
        ' becomes the description of the new host.
        Using frm As New OptionsForm, a As New Answerer(Function(f, t)
                                                           For Each tb As TextBox In f.Controls.OfType(Of TextBox)()
                                                               tb.Text = "Резервный"
                                                           Next
                                                           Return DialogResult.OK
                                                       End Function)
            frm.Show()
            frm.ComboBoxProtocol.SelectedItem = "HTTP"
            ' Choosing HTTP is expected to fill in 8084 as the port.
            Assert.Equal("8084", frm.MaskedTextBoxPort.Text)
            ' 70000 is above 65535, the highest TCP port, so Accept must be disabled and the box
            ' must show the error.
            frm.MaskedTextBoxPort.Text = "70000"
            Assert.False(frm.ButtonAccept.Enabled)
            Assert.Equal("Неправильный номер порта", frm.InputError.GetError(frm.MaskedTextBoxPort))
            frm.ComboBoxProtocol.SelectedItem = "TCP"
            frm.MaskedTextBoxPort.Text = TcpPort.ToString()
            Assert.True(frm.ButtonAccept.Enabled)

            ' The first test reaches the server on TcpPort. The second uses port 1, where the test
            ' expects the connection to fail.
            frm.ButtonTest.PerformClick()
            frm.MaskedTextBoxPort.Text = "1"
            frm.ButtonTest.PerformClick()
            frm.ComboBoxIP.Text = "srv2"
            frm.ButtonAccept.PerformClick()

            ' Accepting a changed host is expected to end with Retry. The third box is the one
            ' whose text box supplied the description.
            Assert.Equal(DialogResult.Retry, frm.DialogResult)
            Assert.Equal("Соединение установлено!", a.Seen(0))
            Assert.StartsWith("Не удалось соединиться с сервером localhost!", a.Seen(1))
            Assert.Equal(3, a.Seen.Count)
        End Using
        Dim cs As ConnectionSettings = Settings.MainSettings.ConnectionSettings
        ' Host joins the entered address and the description, and it is added to Hosts after
        ' localhost.
        Assert.Equal("srv2 Резервный", cs.Host)
        Assert.Equal("localhost;srv2 Резервный", cs.Hosts)
        Assert.Equal("1", cs.Port)
    End Sub
End Class
