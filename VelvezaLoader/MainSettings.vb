''' <summary>
''' Serializable top-level settings: login credentials, a save-password flag and nested connection
''' parameters.
''' </summary>
<Serializable()>
Public Class MainSettings
        Public UserLogin As String = "Administrator"
        Public UserPassword As String = ""
        Public SavePassword As Boolean = True
        Public ConnectionSettings As New ConnectionSettings
End Class
