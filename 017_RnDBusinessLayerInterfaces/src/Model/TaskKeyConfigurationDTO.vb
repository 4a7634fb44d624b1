' These classes describe the entities and entity properties that task keys can be configured
' against. TaskKeyConfigurationDTO lists EntityFilterMetadataDTO entries, and each entry lists
' EntityPropertyDTO items. Both constructors create empty lists, so callers can add items without
' checking for Nothing.
Imports System.Collections.Generic

Namespace Model

  Public Class TaskKeyConfigurationDTO
    Public Sub New()
      SupportedEntities = New List(Of EntityFilterMetadataDTO)
    End Sub

    Public Property SupportedEntities As List(Of EntityFilterMetadataDTO)
  End Class

  Public Class DisplayTypeDTO
    Public Property Value As String

    Public Property DisplayValue As String
  End Class

  Public Class EntityFilterMetadataDTO
    Public Sub New()
      Properties = New List(Of EntityPropertyDTO)
    End Sub
    Public Property EntityName As String
    Public Property EntityDisplayName As String
    Public Property EntityType As String
    Public Property Properties As List(Of EntityPropertyDTO)

  End Class

  Public Class EntityPropertyDTO
    Public Property PropertyType As String
    Public Property PropertyName As String
    Public Property PropertyDisplayName As String
    Public Property Localizable As Boolean
  End Class

End Namespace
