''' <summary>
''' Splash window whose status label, tooltip hint, progress picture, taskbar presence and
''' visibility can be set from any thread. Each setter re-invokes itself through Invoke when
''' InvokeRequired, so background code can report progress without touching controls directly.
''' Pressing Escape or left-clicking the status label sets CancelConnect to True for other code to
''' check.
''' </summary>
Friend Class SplashForm
	Public Delegate Sub StatusCallback(ByVal s As String, ByVal hint As String)
	Public Delegate Sub BooleanCallback(ByVal b As Boolean)
       
	Public Sub New()
		MyBase.new()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
		'Add any initialization after the InitializeComponent() call.
		
	End Sub

 Public Sub SetStatusInfo(ByVal NewStatusText As String, ByVal NewHint as String)
   If Me.InvokeRequired Then
     ' Invoke blocks until the UI thread has run this same overload, so the label is updated
     ' before the caller continues.
     Me.Invoke(New StatusCallback(AddressOf SetStatusInfo), New Object() {NewStatusText, NewHint})
   Else
     LabelStatus.Text = NewStatusText
     Me.ToolTip1.SetToolTip(LabelStatus, NewHint)
     ' Pumps pending messages so the new text paints even while the UI thread is busy in the
     ' caller's work.
     Application.DoEvents()
   End If
 End Sub

 Public Sub SetStatusInfo(ByVal NewStatusText As String)
   ' An empty hint clears the label's tooltip.
   SetStatusInfo(NewStatusText, "")
 End Sub

 Public Sub SetStatusInfo(ByVal NewStatusText As String, ByVal progress As Integer)
   ' For progress 40 the hint becomes "Выполнено 40%".
   SetStatusInfo(NewStatusText, "Выполнено "+ progress.ToString() +"%")
 End Sub

 Public Sub SetProgressVisible(ByVal NewVisible As Boolean)
   If Me.InvokeRequired Then
     Me.Invoke(New BooleanCallback(AddressOf SetProgressVisible), New Object() {NewVisible})
   Else
     PictureBox1.Visible = NewVisible
   End If
	End Sub

 Public Sub SetShowInTaskBar(ByVal NewShow As Boolean)
   If Me.InvokeRequired Then
     Me.Invoke(New BooleanCallback(AddressOf SetShowInTaskBar), New Object() {NewShow})
   Else
     Me.ShowInTaskbar=NewShow
   End If
 End Sub

 Public Sub SetSplashVisible(ByVal NewVisible As Boolean)
   If Me.InvokeRequired Then
     Me.Invoke(New BooleanCallback(AddressOf SetSplashVisible), New Object() {NewVisible})
   Else
     If NewVisible Then
       Me.Show()
     Else
       Me.Hide()
     End If
   End If
 End Sub

 Private Sub SplashForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
   If e.KeyCode = Keys.Escape Then
     CancelConnect = True
   End If
 End Sub

 Private Sub LabelStatus_MouseClick(ByVal sender as Object, ByVal e As MouseEventArgs) Handles LabelStatus.MouseClick
   If e.Button = MouseButtons.Left Then
     CancelConnect = True
   End If
 End Sub
End Class
