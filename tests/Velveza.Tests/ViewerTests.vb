Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

Public Class ViewerTests
    ''' <summary>
    ''' ReportModule is looked up by name in the viewer assembly so that its private members can be
    ''' reached.
    ''' </summary>
    Private Shared ReadOnly ReportModuleType As Type = GetType(ReportViewerFormFR).Assembly.GetType("Velveza.ReportModule")
    Private Shared ReadOnly Bin As String = Path.GetDirectoryName(GetType(ViewerTests).Assembly.Location)
    ''' <summary>
    ''' The sample report lies in the source tree, four levels above the test output folder.
    ''' </summary>
    Private Shared ReadOnly Sample As String = Path.Combine(Bin, "..", "..", "..", "..", "stubs", "FastReport", "Sample.esr")

    Private Shared Function Outline(ByVal frm As ReportViewerFormFR) As FastReport.DevComponents.AdvTree.AdvTree
        ' The outline tree is found inside the preview's outlineControl.
        Return frm.PreviewControl.Controls("outlineControl").Controls.OfType(Of FastReport.DevComponents.AdvTree.AdvTree)().First()
    End Function

    Private Shared Sub OpenFile(ByVal frm As ReportViewerFormFR, ByVal FileName As String)
        GetType(ReportViewerFormFR).GetMethod("OpenFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {FileName})
    End Sub

    <Fact>
    Public Sub OpensPreparedReportRefusesOtherFilesAndDisposesOnClose()
        Dim bad As String = Path.Combine(Harness.NewTempFolder(), "bad.esr")
        File.WriteAllText(bad, "not a report")
        Dim disposed As Boolean
        Using frm As New ReportViewerFormFR, a As New Answerer(Function(f, t) DialogResult.OK)
            frm.Show()
            OpenFile(frm, Sample)
            ' The sample is expected to show two outline nodes and a first page headed Отчёт о
            ' потреблении энергии.
            Assert.Equal(2, Outline(frm).Nodes.Count)
            Assert.StartsWith("Отчёт о потреблении энергии", frm.PreviewControl.Controls("pageView").Text)

            ' A text file is refused with exactly one error box.
            OpenFile(frm, bad)
            Assert.Equal({"Невозможно открыть отчёт!"}, a.Seen)
            ' Closing the form must dispose the report still bound to it.
            AddHandler frm.ReportSource.Disposed, Sub() disposed = True
            frm.Close()
        End Using
        Assert.True(disposed)
    End Sub

    <Fact>
    Public Sub CommandLineFilesOpenOnceThoughTheErrorBoxActivatesTheFormAgain()
        ' The runner's command line names the test assembly: a file that is no report.
        Dim boxes As Integer
        Using frm As New ReportViewerFormFR
            ' Calls the private Activated handler directly, as a real activation would.
            Dim activated As Action = Sub() GetType(ReportViewerFormFR).GetMethod("ReportViewerForm_Activated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {frm, EventArgs.Empty})
            Using a As New Answerer(Function(f, t)
                                        boxes += 1
                                        ' Closing the box activates the form again.
                                        If boxes = 1 Then activated()
                                        Return DialogResult.OK
                                    End Function)
                frm.Show()
                activated()
            End Using
        End Using
        Assert.Equal(1, boxes)
    End Sub

    <Fact>
    Public Sub FastReportAndLocaleComeFromComponents()
        Dim folder As String = Harness.NewTempFolder()
        ' Points ReportModule at an empty folder, so no FastReport copy is found.
        ReportModuleType.GetField("ComponentsPath", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, folder)
        Dim args As New ResolveEventArgs("FastReport, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null")

        ' None there: the viewer asks for its place, and Cancel ends in the warning.
        Using a As New Answerer(Function(f, t) DialogResult.Cancel)
            ' Both boxes get Cancel. The handler then returns Nothing, and the second box must be
            ' the warning.
            Assert.Null(ReportModule.MyResolveEventHandler(Nothing, args))
            Assert.Equal(2, a.Seen.Count)
            Assert.StartsWith("Не удалось загрузить необходимые компоненты!", a.Seen(1))
        End Using

        For Each prefix As String In {"1.0.0.5", "1.0.0.7", "new"}
            File.Copy(Path.Combine(Bin, "FastReport.dll"), Path.Combine(folder, prefix & ".FastReport.dll"))
        Next
        Assert.Equal(Path.Combine(folder, "1.0.0.7.FastReport.dll"), ReportModule.MyResolveEventHandler(Nothing, args).Location)

        ' LoadLocale is expected to load a .frl file with any prefix from the folder, so outline
        ' nodes come out in Russian.
        File.Copy(Path.Combine(Bin, "Server", "Russian.frl"), Path.Combine(folder, "123.Russian.frl"))
        ReportModuleType.GetMethod("LoadLocale", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        Using frm As New ReportViewerFormFR
            OpenFile(frm, Sample)
            Assert.Equal("Страница 1", Outline(frm).Nodes(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub CallerBindsReportSetsStyleAndNarrowsTheOutline()
        Using frm As New ReportViewerFormFR
            frm.Show()
            Dim report As New FastReport.Report
            ' Binding a report is expected to attach it to the form's preview control.
            frm.ReportSource = report
            Assert.Same(frm.PreviewControl, report.Preview)
            frm.UIstyle = FastReport.Utils.UIStyle.Dark
            Assert.Equal(FastReport.Utils.UIStyle.Dark, frm.PreviewControl.UIStyle)

            ' SetOtherProps is expected to set the outline splitter to 80 and the outline
            ' background to light yellow.
            frm.SetOtherProps()
            Assert.Equal(80, frm.PreviewControl.Controls.OfType(Of FastReport.DevComponents.DotNetBar.ExpandableSplitter)().First().SplitPosition)
            Assert.Equal(Drawing.Color.LightYellow, Outline(frm).BackColor)
        End Using
    End Sub
End Class
