''' <summary>
''' Main window that previews prepared report files named on the command line.
''' </summary>
Public Class ReportViewerFormFR

#Region "Поля и Свойства"

    Private FileName As String
    Private OpenFlag As Boolean = False
    Private fr As FastReport.Report

    Public Property ReportSource() As FastReport.Report
        Get
            Return fr
        End Get
        Set(ByVal value As FastReport.Report)
            fr = value
            ' Binds the report to this form's preview control, so value must not be Nothing.
            fr.Preview = PreviewControl1
        End Set
    End Property

    Public ReadOnly Property PreviewControl() As FastReport.Preview.PreviewControl
        Get
            Return PreviewControl1
        End Get
    End Property

    ''' <summary>
    ''' Adjusts the library's inner preview controls, found by type and name; any failure is
    ''' swallowed so the defaults stay.
    ''' </summary>
    Public Sub SetOtherProps()
        Try
            For Each my_item As System.Windows.Forms.Control In PreviewControl.Controls
                If TypeOf (my_item) Is FastReport.DevComponents.DotNetBar.ExpandableSplitter Then
                    With CType(my_item, FastReport.DevComponents.DotNetBar.ExpandableSplitter)
                        If .SplitPosition > 80 Then .SplitPosition = 80
                    End With
                End If

                'Выделение цветом листов и изменение ширины
                If my_item.Name = "outlineControl" Then
                    For Each z As System.Windows.Forms.Control In my_item.Controls
                        If TypeOf (z) Is FastReport.DevComponents.AdvTree.AdvTree Then
                            With CType(z, FastReport.DevComponents.AdvTree.AdvTree)
                                .BackColor = System.Drawing.Color.LightYellow
                                .ExpandWidth = 0
                            End With
                        End If
                    Next
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub


    Public Property EnableAdditionalSave() As Boolean = False
    Public Property UIstyle() As FastReport.Utils.UIStyle
        Get
            Return PreviewControl1.UIStyle
        End Get
        Set(ByVal value As FastReport.Utils.UIStyle)
            PreviewControl1.UIStyle = value
        End Set
    End Property

#End Region

#Region "Обработчики событий формы"

    Private Sub ReportViewerForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Activated fires on every activation, also when an error box about a file closes; the
        ' flag, cleared before the first file opens, makes the command-line files open only
        ' once, after the form is shown. Files that don't exist are skipped, and each opened file
        ' replaces the previous one in the preview.
        If OpenFlag Then
            OpenFlag = False
            For Each argFileName As String In My.Application.CommandLineArgs
                If IO.File.Exists(argFileName) Then
                   OpenFile(argFileName)
                End If
            Next
        End If
    End Sub

    Private Sub ReportViewerForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Если на форме есть отчет, то при закрытии его надо диспоузить
        If Not ReportSource Is Nothing Then
            ReportSource.Dispose()
        End If
    End Sub

    Private Sub ReportViewerForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If My.Application.CommandLineArgs.Count > 0 Then
            ' Opening is deferred to Activated.
            OpenFlag = True
        End If
        EnableAdditionalSave = False
    End Sub

#End Region

#Region "Подпрограммы и Функции"

    Private Sub OpenFile(ByVal OpenFileName As String)
        Dim prev As FastReport.Report = fr
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            fr = New FastReport.Report
            fr.LoadPrepared(OpenFileName)
            ReportSource = fr
            fr.ShowPrepared()
            ' The report shown before is released; FileName changes only when loading and
            ' showing succeed.
            If prev IsNot Nothing Then prev.Dispose()
            FileName = OpenFileName
        Catch ex As Exception
            ' The report that failed is released and the one shown before stays.
            If fr IsNot prev Then fr.Dispose()
            fr = prev
            MessageBox.Show("Невозможно открыть отчёт!", "Ошибка!", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub

#End Region

    Public Sub New()
        InitializeComponent()
        Dim er As New FastReport.EnvironmentSettings
        ' Turns off the library's progress window for report operations.
        er.ReportSettings.ShowProgress = False
    End Sub
End Class
