' Supplies translations for a function label by reusing ComponentGroup's name, quantity and child
' wiring. It replaces only the translation lookup, which matches Name against each child's
' Functions instead of its Groups.
Namespace ComponentLabel
  Public Class ComponentFunction
    Inherits ComponentGroup

    Private mTranslations As List(Of BusinessLayer.Interfaces.Model.TranslationDTO)

    Public Overrides ReadOnly Property Translations As List(Of BusinessLayer.Interfaces.Model.TranslationDTO)
      Get
        If mTranslations Is Nothing Then
          mTranslations = Enumerable.Empty(Of BusinessLayer.Interfaces.Model.TranslationDTO).ToList
        End If

        ' Once a match has been cached, a later lookup that finds nothing still returns that
        ' earlier list.
        If Me.Items IsNot Nothing Then
          Dim lItem As ComponentList.ComponentTreeNode = Items.FirstOrDefault(Function(x) x.Data.Functions IsNot Nothing AndAlso x.Data.Functions.Any(Function(g) g.Description = Me.Name))
          If lItem IsNot Nothing Then
            'CopyToTranslation
            Dim lTranslations As List(Of BusinessLayer.Interfaces.Model.TranslationDTO) = lItem.Data.Functions.First(Function(g) g.Description = Me.Name).Translations
            If lTranslations IsNot Nothing Then
              mTranslations = lTranslations
            End If
          End If
        End If

        Return mTranslations
      End Get
    End Property
  End Class
End Namespace
