Imports System.CodeDom.Compiler
Imports System.IO
Imports Xunit

Public Class StartModuleTests
    ''' <summary>
    ''' The test writes into this machine-wide folder and removes its own file afterwards.
    ''' </summary>
    Private Shared ReadOnly ComponentsFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "VelvezaMain", "Components")

    ''' <summary>A loader whose MainModule.Main writes its version into the file Marker.</summary>
    Private Shared Sub MakeLoader(ByVal FileName As String, ByVal Version As String, ByVal Marker As String)
        ' The generated loader has the given assembly version, and its Velveza.MainModule.Main
        ' writes that version into Marker, which shows which loader ran.
        Dim src As String = "[assembly: System.Reflection.AssemblyVersion(""" & Version & """)] namespace Velveza { public static class MainModule { public static void Main() { System.IO.File.WriteAllText(@""" & Marker & """, """ & Version & """); } } }"
        Dim res As CompilerResults = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(New CompilerParameters With {.OutputAssembly = FileName}, src)
        Assert.False(res.Errors.HasErrors)
    End Sub

    Private Shared Function RunLauncher(ByVal Folder As String, ByVal Marker As String) As String
        ' Deleting the marker first means the text read back can only come from this run.
        File.Delete(Marker)
        ' Runs the copied launcher under mono without the shell and allows it 60 seconds.
        Using p As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Folder, "VelvezaMain.exe") & """") With {.UseShellExecute = False})
            Assert.True(p.WaitForExit(60000))
        End Using
        Return File.ReadAllText(Marker)
    End Function

    <Fact>
    Public Sub LauncherRunsTheNewestLoader()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "VelvezaStart" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Directory.CreateDirectory(ComponentsFolder)
        File.Copy(GetType(Velveza.StartModule).Assembly.Location, Path.Combine(folder, "VelvezaMain.exe"))
        Dim marker As String = Path.Combine(folder, "ran.txt")
        Dim versioned As String = Path.Combine(ComponentsFolder, "7.0.0.VelvezaLoader.dll")
        Try
            ' The Components folder holds 7.0.0 and the launcher's folder holds 5.0.0, and the
            ' newer one must run.
            MakeLoader(Path.Combine(folder, "VelvezaLoader.dll"), "5.0.0", marker)
            MakeLoader(versioned, "7.0.0", marker)
            Assert.Equal("7.0.0", RunLauncher(folder, marker))

            ' A local 8.0.0 then beats the cached 7.0.0, so the loader is chosen by version, not
            ' by where it lies.
            MakeLoader(Path.Combine(folder, "VelvezaLoader.dll"), "8.0.0", marker)
            Assert.Equal("8.0.0", RunLauncher(folder, marker))
        Finally
            ' Removes the file from the shared folder even when an assertion failed.
            File.Delete(versioned)
        End Try
    End Sub
End Class
