' Stand-in for the client application that the server hands out (IClient, IClient2): only what
' the loader calls. Its main window shows the signed-in user and whether the connection is
' marked secure, signs in again through Autorize and opens the report viewer on a prepared
' report through GetDistribFile.
Imports System.Windows.Forms

Public Class VelvezaClient
    Implements IClient, IClient2

    ' The loader makes one instance for IClient and another for IClient2: the delegate is shared.
    Friend Shared AutorizeDelegate As CommonModule.AsInteger2Delegate

    Public Property Autorize As CommonModule.AsInteger2Delegate Implements IClient2.Autorize
        Get
            Return AutorizeDelegate
        End Get
        Set(ByVal value As CommonModule.AsInteger2Delegate)
            AutorizeDelegate = value
        End Set
    End Property

    Public Function Start(ByVal ID_USER As Integer, ByVal GetDistribFile As CommonModule.AsString1Delegate) As Form Implements IClient.Start
        Return New ClientForm(ID_USER, GetDistribFile)
    End Function
End Class

Public Class ClientForm
    Inherits Form

    Public ReadOnly LabelUser As New Label With {.Dock = DockStyle.Top, .Height = 40}
    Public ReadOnly ButtonLogin As New Button With {.Text = "Повторный вход", .Location = New Drawing.Point(10, 50), .Width = 140}
    Public ReadOnly ButtonReport As New Button With {.Text = "Открыть отчёт...", .Location = New Drawing.Point(160, 50), .Width = 140}
    Private ReadOnly GetDistribFile As CommonModule.AsString1Delegate

    Public Sub New(ByVal ID_USER As Integer, ByVal GetDistribFile As CommonModule.AsString1Delegate)
        Me.GetDistribFile = GetDistribFile
        Text = "АСКУРДЭ"
        ClientSize = New Drawing.Size(320, 90)
        StartPosition = FormStartPosition.CenterScreen
        Controls.AddRange(New Control() {LabelUser, ButtonLogin, ButtonReport})
        ShowUser(ID_USER)
        AddHandler ButtonLogin.Click, Sub() ShowUser(VelvezaClient.AutorizeDelegate("", "***"))
        AddHandler ButtonReport.Click, Sub() OpenReport()
    End Sub

    Private Sub ShowUser(ByVal ID_USER As Integer)
        LabelUser.Text = "Пользователь: " & ID_USER.ToString() & vbCrLf & If(EncriptionEnable, "Соединение защищено", "Соединение не защищено")
    End Sub

    Private Sub OpenReport()
        Dim viewer As String = GetDistribFile("VelvezaReportViewer.exe")
        If viewer = "" Then
            MessageBox.Show("Просмотр отчётов недоступен!", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Using o As New OpenFileDialog With {.Filter = "ЭСКО отчёт|*.esr|Все файлы|*.*", .Title = "Открыть ЭСКО отчёт"}
            If o.ShowDialog(Me) = DialogResult.OK Then Process.Start(viewer, """" & o.FileName & """")
        End Using
    End Sub
End Class
