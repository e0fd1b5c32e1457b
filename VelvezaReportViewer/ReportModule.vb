' Starts the report viewer after arranging for FastReport assemblies to be found in a shared
' components folder under common application data. Main sets that folder, attaches the
' assembly-resolve handler, loads a Russian locale file and then runs the form. The order matters:
' the handler must be attached before any FastReport type is needed. For a missing FastReport
' assembly, the handler loads the highest-versioned matching DLL in that folder. If loading fails,
' it lets the user browse for the file until a load succeeds or they cancel.
Imports System.IO
Imports System.Reflection
Imports FastReport.Utils

Module ReportModule
    Private SettingsPath As String
    Private ComponentsPath As String

    Public Sub Main()
        'Путь к компонентам в общем рассоложении программ Эско
        SettingsPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "VelvezaMain")
        ComponentsPath = Path.Combine(SettingsPath, "Components")

        ' Attached before LoadLocale and CreateForm, because both use FastReport types that may
        ' exist only in the components folder.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf MyResolveEventHandler

        LoadLocale()
        Application.Run(CreateForm())
    End Sub

    ' The form is created in a method of its own: Mono loads the types of the form's fields
    ' (FastReport) when it compiles the method that creates it, here after the handler is attached.
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function CreateForm() As Form
        Return New Velveza.ReportViewerFormFR
    End Function


    Private Sub LoadLocale()
        Try

            If Directory.Exists(ComponentsPath) Then
                ' Only the first matching locale file is loaded. Any failure is swallowed, so the
                ' viewer still runs with its default texts.
                For Each n In Directory.GetFiles(ComponentsPath, "*.Russian.frl")
                    FastReport.Utils.Res.LoadLocale(n)
                    Exit For
                Next
            End If

        Catch ex As Exception
        End Try
    End Sub



    Public Function MyResolveEventHandler(ByVal sender As Object, ByVal args As ResolveEventArgs) As System.Reflection.Assembly
        Dim r As Assembly = Nothing
        ' Only FastReport assemblies are handled. For any other name, Nothing is returned and
        ' normal resolution fails as usual.
        If args.Name.ToUpper.Contains("FastReport".ToUpper) Then
            Dim a As String = args.Name.Substring(0, args.Name.IndexOf(",")) & ".dll"
            Dim s As String = ""
            ' Starts at version 0.0 with an empty path, so the first file with a parsable version
            ' wins unless a higher one follows.
            Dim v As Version = New Version()
            If Directory.Exists(ComponentsPath) Then
                For Each n In Directory.GetFiles(ComponentsPath, "*." & a)
                    Try
                        ' For example, "1.2.3.FastReport.dll" has ".FASTREPORT.DLL" removed,
                        ' leaving "1.2.3". Names without a valid version prefix throw here and are
                        ' skipped.
                        Dim b As Version = New Version(Path.GetFileName(n).ToUpper.Replace(("." & a).ToUpper, ""))
                        If v < b Then v = b : s = n
                    Catch ex As Exception

                    End Try
                Next
            End If

            ' If no file was found, s is empty and File.Exists fails, so the user is prompted
            ' straight away. Each file they pick is retried until it loads or they cancel.
            Do
                Try
                    If File.Exists(s) Then
                        r = System.Reflection.Assembly.LoadFile(s)
                        If Not r Is Nothing Then Exit Do
                    End If
                Catch ex As Exception

                End Try

                If MessageBox.Show("Не удалось загрузить компонент " & a & vbCrLf & _
                                   "Укажите его местоположение...", "Внимание!", _
                                    MessageBoxButtons.OKCancel, _
                                    MessageBoxIcon.Exclamation, _
                                    MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Cancel Then
                    Exit Do
                End If

                Using o As OpenFileDialog = New OpenFileDialog
                    o.CheckFileExists = True : o.CheckPathExists = True
                    o.Filter = "Библиотека DLL|*.dll"
                    o.Title = "Выбор файла компонента приложения"

                    If o.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Do
                    s = o.FileName
                End Using
            Loop
        
            ' Returning Nothing makes the runtime report the load failure after this notice.
            If r Is Nothing Then
                MessageBox.Show("Не удалось загрузить необходимые компоненты!" & vbCrLf & _
                                "Для корректной работы функции требуется загрузка этих комопонентов с сервера при запуске АСКУРДЭ", _
                                "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
        Return r
    End Function
End Module
