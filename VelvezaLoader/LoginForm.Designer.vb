Option Strict On
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoginForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет метод Dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginForm))
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblLogin = New System.Windows.Forms.Label
        Me.SaveCheckBox = New System.Windows.Forms.CheckBox
        Me.cmdLogCancel = New System.Windows.Forms.Button
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.cmdLogOk = New System.Windows.Forms.Button
        Me.txtLogin = New System.Windows.Forms.TextBox
        Me.frLog = New System.Windows.Forms.GroupBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonServer = New System.Windows.Forms.Button
        Me.LabelHost = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frLog.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(16, 48)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(45, 13)
        Me.lblPassword.TabIndex = 6
        Me.lblPassword.Text = "Пароль"
        '
        'lblLogin
        '
        Me.lblLogin.AutoSize = True
        Me.lblLogin.Location = New System.Drawing.Point(16, 8)
        Me.lblLogin.Name = "lblLogin"
        Me.lblLogin.Size = New System.Drawing.Size(103, 13)
        Me.lblLogin.TabIndex = 5
        Me.lblLogin.Text = "Имя пользователя"
        '
        'SaveCheckBox
        '
        Me.SaveCheckBox.AutoSize = True
        Me.SaveCheckBox.Location = New System.Drawing.Point(16, 88)
        Me.SaveCheckBox.Name = "SaveCheckBox"
        Me.SaveCheckBox.Size = New System.Drawing.Size(118, 17)
        Me.SaveCheckBox.TabIndex = 2
        Me.SaveCheckBox.Text = "Сохранить пароль"
        Me.ToolTip1.SetToolTip(Me.SaveCheckBox, "Позволяет осуществлять вход" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "без ввода пароля п" & _
                "ри следующем сеансе работы")
        '
        'cmdLogCancel
        '
        Me.cmdLogCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdLogCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdLogCancel.Location = New System.Drawing.Point(144, 125)
        Me.cmdLogCancel.Name = "cmdLogCancel"
        Me.cmdLogCancel.Size = New System.Drawing.Size(84, 24)
        Me.cmdLogCancel.TabIndex = 2
        Me.cmdLogCancel.Text = "&Отмена"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(16, 64)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(115, 20)
        Me.txtPassword.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtPassword, "Пароль, выданный администратором" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Внимание! Восстановить забытый " & _
                "пароль невозможно")
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(85, 85)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'cmdLogOk
        '
        Me.cmdLogOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdLogOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdLogOk.Location = New System.Drawing.Point(54, 125)
        Me.cmdLogOk.Name = "cmdLogOk"
        Me.cmdLogOk.Size = New System.Drawing.Size(84, 24)
        Me.cmdLogOk.TabIndex = 1
        Me.cmdLogOk.Text = "&Вход"
        '
        'txtLogin
        '
        Me.txtLogin.Location = New System.Drawing.Point(16, 24)
        Me.txtLogin.Name = "txtLogin"
        Me.txtLogin.Size = New System.Drawing.Size(115, 20)
        Me.txtLogin.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.txtLogin, "Имя, назначенное администратором" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "для работы в системы")
        '
        'frLog
        '
        Me.frLog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.frLog.Controls.Add(Me.txtPassword)
        Me.frLog.Controls.Add(Me.txtLogin)
        Me.frLog.Controls.Add(Me.lblLogin)
        Me.frLog.Controls.Add(Me.lblPassword)
        Me.frLog.Controls.Add(Me.SaveCheckBox)
        Me.frLog.Location = New System.Drawing.Point(86, 5)
        Me.frLog.Name = "frLog"
        Me.frLog.Size = New System.Drawing.Size(142, 112)
        Me.frLog.TabIndex = 0
        Me.frLog.TabStop = False
        '
        'ButtonServer
        '
        Me.ButtonServer.FlatAppearance.BorderSize = 0
        Me.ButtonServer.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ButtonServer.Image = CType(resources.GetObject("ButtonServer.Image"), System.Drawing.Image)
        Me.ButtonServer.Location = New System.Drawing.Point(10, 124)
        Me.ButtonServer.Name = "ButtonServer"
        Me.ButtonServer.Size = New System.Drawing.Size(26, 26)
        Me.ButtonServer.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.ButtonServer, "Выбор сервера")
        '
        'LabelHost
        '
        Me.LabelHost.AutoEllipsis = True
        Me.LabelHost.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.LabelHost.Location = New System.Drawing.Point(-1, 93)
        Me.LabelHost.Name = "LabelHost"
        Me.LabelHost.Size = New System.Drawing.Size(87, 29)
        Me.LabelHost.TabIndex = 4
        Me.LabelHost.Text = "Host" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Сервер"
        Me.LabelHost.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolTip1.SetToolTip(Me.LabelHost, "Имя сервера, к которому" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "производится подключение")
        '
        'LoginForm
        '
        Me.AcceptButton = Me.cmdLogOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdLogCancel
        Me.ClientSize = New System.Drawing.Size(240, 159)
        Me.Controls.Add(Me.ButtonServer)
        Me.Controls.Add(Me.frLog)
        Me.Controls.Add(Me.cmdLogCancel)
        Me.Controls.Add(Me.cmdLogOk)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.LabelHost)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LoginForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Вход в систему"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frLog.ResumeLayout(False)
        Me.frLog.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblLogin As System.Windows.Forms.Label
    Friend WithEvents SaveCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents cmdLogCancel As System.Windows.Forms.Button
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdLogOk As System.Windows.Forms.Button
    Friend WithEvents txtLogin As System.Windows.Forms.TextBox
    Friend WithEvents frLog As System.Windows.Forms.GroupBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ButtonServer As System.Windows.Forms.Button
    Friend WithEvents LabelHost As System.Windows.Forms.Label

End Class
