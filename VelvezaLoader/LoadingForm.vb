''' <summary>
''' Окно, показываемое во время загрузки дополнительных компонентов.
''' </summary>
Friend Class LoadingForm
End Class
