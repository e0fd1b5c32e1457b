Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Настройки (XML-файлы) и компоненты в папке SettingsPath.
''' </summary>
Public Module SettingsModule
    ''' <summary>
    ''' Every path below is built from this, so it must be set before any other member is used.
    ''' </summary>
    Public SettingsPath As String

    Public ReadOnly Property ComponentsPath() As String
        Get
            Return Path.Combine(SettingsPath, "Components")
        End Get
    End Property

    ''' <summary>
    ''' A negative ID names the shared file, for example "Main.xml"; ID 5 gives "Main.5.xml".
    ''' </summary>
    Private Function SettingsFile(ByVal Name As String, ByVal ID As Integer) As String
        Return Path.Combine(SettingsPath, If(ID < 0, Name, Name & "." & ID.ToString) & ".xml")
    End Function

    Public Function LoadSettings(ByVal Name As String, ByVal SettingsType As Type, ByVal ID As Integer) As Object
        Dim fn As String = SettingsFile(Name, ID)
        ' A missing file gives Nothing instead of throwing, so callers must handle Nothing.
        If Not File.Exists(fn) Then Return Nothing
        Using fs As New FileStream(fn, FileMode.Open, FileAccess.Read)
            Return New XmlSerializer(SettingsType).Deserialize(fs)
        End Using
    End Function

    Public Sub SaveSettings(ByVal Name As String, ByVal Value As Object, ByVal ID As Integer)
        Directory.CreateDirectory(SettingsPath)
        ' FileMode.Create replaces an existing file; the serializer uses Value's runtime type, so
        ' LoadSettings must be given that same type to read it back.
        Using fs As New FileStream(SettingsFile(Name, ID), FileMode.Create, FileAccess.Write)
            Call New XmlSerializer(Value.GetType).Serialize(fs, Value)
        End Using
    End Sub

    Public Function LoadFile(ByVal Folder As String, ByVal Name As String) As Byte()
        Dim fn As String = Path.Combine(Folder, Name)
        ' As in LoadSettings, a missing file gives Nothing.
        If Not File.Exists(fn) Then Return Nothing
        Return File.ReadAllBytes(fn)
    End Function

    Public Function LoadComponent(ByVal Name As String) As Byte()
        Return LoadFile(ComponentsPath, Name)
    End Function

    Public Sub SaveComponent(ByVal Name As String, ByVal Data As Byte())
        ' The folder is created on demand, and an existing component of the same name is
        ' overwritten.
        Directory.CreateDirectory(ComponentsPath)
        File.WriteAllBytes(Path.Combine(ComponentsPath, Name), Data)
    End Sub
End Module
