' Stand-in for the commercial FastReport library: only the members that the report viewer
' (VelvezaReportViewer) calls. A prepared report here is a plain XML file:
'   <preparedreport><page>text of page 1</page><page>...</page></preparedreport>
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.Linq

Public Enum PreviewButtons
    None = 0
End Enum

Public Class ReportSettings
    Public Property ShowPerformance As Boolean
    Public Property ShowProgress As Boolean = True
End Class

Public Class PreviewSettings
    Public Property Icon As Icon
    Public Property Text As String
End Class

Public Class EnvironmentSettings
    Inherits System.ComponentModel.Component
    Public Property DesignerSettings As New Design.DesignerSettings
    Public Property EmailSettings As New Export.Email.EmailSettings
    Public Property PreviewSettings As New PreviewSettings
    ''' <summary>
    ''' This stub keeps a separate object per instance, so settings changed on a new
    ''' EnvironmentSettings reach no report; in FastReport these properties act on the library's
    ''' global configuration.
    ''' </summary>
    Public Property ReportSettings As New ReportSettings
    Public Property UIStyle As Utils.UIStyle
End Class

''' <summary>
''' Отчёт: загружает подготовленный отчёт и показывает его страницы в привязанном Preview.
''' </summary>
Public Class Report
    Inherits System.ComponentModel.Component
    Private Pages As New List(Of String)
    Public Property Preview As Preview.PreviewControl

    Public Sub LoadPrepared(ByVal FileName As String)
        Dim root As XElement = XDocument.Load(FileName).Root
        If root.Name.LocalName <> "preparedreport" Then Throw New FormatException("Not a prepared report: " & FileName)
        Pages.Clear()
        For Each p As XElement In root.Elements("page")
            Pages.Add(p.Value)
        Next
    End Sub

    Public Sub ShowPrepared()
        ' This stub needs Preview to be set and throws without it; FastReport opens its own
        ' preview window when no Preview is attached.
        Preview.ShowPages(Pages)
    End Sub
End Class

Namespace Design
    Public Class DesignerRestrictions
    End Class

    Public Class DesignerSettings
        Public Property ApplicationConnection As Object
        Public Property DefaultFont As Font
        Public Property Icon As Icon
        Public Property Restrictions As DesignerRestrictions
        Public Property Text As String
    End Class
End Namespace

Namespace Export.Email
    Public Class EmailSettings
        Public Property Address As String
        Public Property Host As String
        Public Property MessageTemplate As String
        Public Property Name As String
        Public Property Password As String
        Public Property UserName As String
    End Class
End Namespace

Namespace Utils
    Public Enum UIStyle
        Classic = 0
        Light = 1
        Blue = 2
        Silver = 3
        Dark = 4
    End Enum

    Public NotInheritable Class Res
        ''' <summary>The loaded locale file; its Preview/Page@Text names the pages in the outline.</summary>
        Friend Shared Locale As XDocument

        Public Shared Sub LoadLocale(ByVal FileName As String)
            Locale = XDocument.Load(FileName)
        End Sub

        Friend Shared Function PageText() As String
            Dim el As XElement = If(Locale Is Nothing, Nothing, Locale.Root.Element("Preview")?.Element("Page"))
            Return If(el Is Nothing, "Page", el.@Text)
        End Function
    End Class
End Namespace

Namespace DevComponents.DotNetBar
    Public Class ExpandableSplitter
        Inherits Splitter
    End Class
End Namespace

Namespace DevComponents.AdvTree
    Public Class AdvTree
        Inherits TreeView
        Public Property ExpandWidth As Integer = 16
    End Class
End Namespace

Namespace Preview
    ''' <summary>
    ''' Просмотр: слева outlineControl со списком страниц (AdvTree), разделитель, справа текст страницы.
    ''' </summary>
    Public Class PreviewControl
        Inherits UserControl
        Private ReadOnly Outline As New Panel With {.Name = "outlineControl", .Dock = DockStyle.Left, .Width = 150}
        Private ReadOnly Tree As New DevComponents.AdvTree.AdvTree With {.Dock = DockStyle.Fill, .HideSelection = False}
        Private ReadOnly PageView As New TextBox With {.Name = "pageView", .Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}
        Public Property Buttons As PreviewButtons
        Public Property UIStyle As Utils.UIStyle

        Public Sub New()
            Outline.Controls.Add(Tree)
            Controls.Add(PageView)
            Controls.Add(New DevComponents.DotNetBar.ExpandableSplitter With {.Dock = DockStyle.Left})
            Controls.Add(Outline)
            AddHandler Tree.AfterSelect, Sub(s, e) PageView.Text = CStr(e.Node.Tag)
        End Sub

        Friend Sub ShowPages(ByVal Pages As List(Of String))
            Tree.Nodes.Clear()
            For i As Integer = 0 To Pages.Count - 1
                Tree.Nodes.Add(New TreeNode(Utils.Res.PageText() & " " & (i + 1).ToString) With {.Tag = Pages(i)})
            Next
            PageView.Text = If(Pages.Count > 0, Pages(0), "")
            If Tree.Nodes.Count > 0 Then Tree.SelectedNode = Tree.Nodes(0)
        End Sub
    End Class
End Namespace
