' Bundles a shortcut's task filters, its filter expression and an outdated-version flag.
Namespace Model.Launchpad
Public Class ShortcutPropertiesDTO
    Public Property TaskFilterList As List(Of TaskFilterDTO)
    Public Property TaskFilterExpression As String
    Public Property IsTaskVersionOutdated As Boolean
End Class
End Namespace
