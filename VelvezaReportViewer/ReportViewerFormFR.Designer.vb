<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportViewerFormFR
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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
        Dim DesignerSettings2 As FastReport.Design.DesignerSettings = New FastReport.Design.DesignerSettings
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportViewerFormFR))
        Dim DesignerRestrictions2 As FastReport.Design.DesignerRestrictions = New FastReport.Design.DesignerRestrictions
        Dim EmailSettings2 As FastReport.Export.Email.EmailSettings = New FastReport.Export.Email.EmailSettings
        Dim PreviewSettings2 As FastReport.PreviewSettings = New FastReport.PreviewSettings
        Dim ReportSettings2 As FastReport.ReportSettings = New FastReport.ReportSettings
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.PreviewControl1 = New FastReport.Preview.PreviewControl
        Me.EnvironmentSettings1 = New FastReport.EnvironmentSettings
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "esr"
        Me.OpenFileDialog1.Filter = "ЭСКО отчёт|*.esr|Все файлы|*.*"
        Me.OpenFileDialog1.Title = "Открыть ЭСКО отчёт"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Title = "Сохранить отчёт"
        '
        'PreviewControl1
        '
        Me.PreviewControl1.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.PreviewControl1.Buttons = CType(3839, FastReport.PreviewButtons)
        Me.PreviewControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewControl1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.PreviewControl1.Location = New System.Drawing.Point(0, 0)
        Me.PreviewControl1.Name = "PreviewControl1"
        Me.PreviewControl1.Size = New System.Drawing.Size(934, 633)
        Me.PreviewControl1.TabIndex = 0
        Me.PreviewControl1.UIStyle = CType(3, FastReport.Utils.UIStyle)
        '
        'DesignerSettings2
        '
        DesignerSettings2.ApplicationConnection = Nothing
        DesignerSettings2.DefaultFont = New System.Drawing.Font("Arial", 10.0!)
        DesignerSettings2.Icon = CType(resources.GetObject("DesignerSettings2.Icon"), System.Drawing.Icon)
        DesignerSettings2.Restrictions = DesignerRestrictions2
        DesignerSettings2.Text = ""
        '
        'EnvironmentSettings1.DesignerSettings
        '
        Me.EnvironmentSettings1.DesignerSettings = DesignerSettings2
        '
        'EmailSettings2
        '
        EmailSettings2.Address = ""
        EmailSettings2.Host = ""
        EmailSettings2.MessageTemplate = ""
        EmailSettings2.Name = ""
        EmailSettings2.Password = ""
        EmailSettings2.UserName = ""
        '
        'EnvironmentSettings1.EmailSettings
        '
        Me.EnvironmentSettings1.EmailSettings = EmailSettings2
        '
        'PreviewSettings2
        '
        PreviewSettings2.Icon = CType(resources.GetObject("PreviewSettings2.Icon"), System.Drawing.Icon)
        PreviewSettings2.Text = ""
        '
        'EnvironmentSettings1.PreviewSettings
        '
        Me.EnvironmentSettings1.PreviewSettings = PreviewSettings2
        '
        'ReportSettings2
        '
        ReportSettings2.ShowPerformance = True
        '
        'EnvironmentSettings1.ReportSettings
        '
        Me.EnvironmentSettings1.ReportSettings = ReportSettings2
        Me.EnvironmentSettings1.UIStyle = CType(3, FastReport.Utils.UIStyle)
        '
        'ReportViewerFormFR
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(934, 633)
        Me.Controls.Add(Me.PreviewControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(320, 240)
        Me.Name = "ReportViewerFormFR"
        Me.Text = "АСКУРДЭ Просмотр отчётов"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents PreviewControl1 As FastReport.Preview.PreviewControl
    Friend WithEvents EnvironmentSettings1 As FastReport.EnvironmentSettings

End Class
