''' <summary>
''' Контракт сервера, общий для сервера и клиента (.NET Remoting). Класс, а не интерфейс:
''' LoginForm импортирует его через Imports.
''' </summary>
Public MustInherit Class IVelvezaSrv
    Inherits MarshalByRefObject

    Public MustOverride Function GetReady() As Boolean
    ''' <summary>
    ''' Возвращает идентификатор пользователя, либо -2 (нет пользователя), -3 (неверный пароль),
    ''' -4 (учётная запись активна на другом компьютере).
    ''' </summary>
    Public MustOverride Function Login(ByVal User As String, ByVal Pass As Byte()) As Integer
    Public MustOverride Function GetClientList(ByVal Name As String) As FileInfo()
    ''' <summary>
    ''' Отдаёт часть Part (с 1) файла FileName; Parts получает число частей.
    ''' </summary>
    Public MustOverride Function GetClient(ByVal FileName As String, ByVal Part As Integer, ByRef Parts As Integer, ByRef Data As Byte()) As Boolean
End Class

''' <summary>
''' Описание файла из списка клиента.
''' </summary>
<Serializable()>
Public Class FileInfo
    Public FileName As String
    Public Version As String
    Public Hash As String
    Public AssemblyName As String
    Public Length As Integer
    Public Common As Boolean
    Public Main As Boolean
    Public Compress As Boolean
    Public MustRestart As Boolean
End Class

''' <summary>
''' Клиентское приложение, которое загрузчик получает с сервера.
''' </summary>
Public Interface IClient
    Function Start(ByVal ID_USER As Integer, ByVal GetDistribFile As CommonModule.AsString1Delegate) As System.Windows.Forms.Form
End Interface

Public Interface IClient2
    Property Autorize As CommonModule.AsInteger2Delegate
End Interface
