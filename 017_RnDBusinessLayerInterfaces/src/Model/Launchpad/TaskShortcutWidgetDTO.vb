' A widget subtype that points at one task version and carries filters plus a filter expression.
Imports RnD.Common.Interfaces

Namespace Model.Launchpad
Public Class TaskShortcutWidgetDTO   
    Inherits WidgetDTO

    Public Property Task As Decimal 
    Public Property Version As Decimal
    Public Property FilterList As List(Of TaskFilterDTO)
    Public Property FilterExpression As String
End Class
End Namespace
