' Presents a component tree node as a named label group. Name, quantities, format and percent
' flags read and write straight through to the node's ComponentFullDTO, and Items is the node's
' own child list. The constructor creates that DTO with empty allergen sets, so these pass-through
' properties always have a Data object. Translations are looked up on each read by searching the
' children for a group entry whose description equals Name.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace ComponentLabel
  Public Class ComponentGroup
    Inherits ComponentList.ComponentTreeNode

    Public Sub New()
      ' The node is neither forced as root nor flagged as a group, and because Data is set, IsRoot
      ' is False.
      MyBase.New(New BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO() With {
                 .DirectAllergens = Enumerable.Empty(Of AllergenDTO),
                 .Allergens = Enumerable.Empty(Of AllergenDTO)
                             }, False, False)
    End Sub

    Public Property Name As String
      Get
        Return Me.Data.Description
      End Get
      Set(value As String)
        Data.Description = value
      End Set
    End Property

    ''' <summary>
    ''' Items and Childs are the same list, so changes made through either are seen by the other and
    ''' by AddGroup.
    ''' </summary>
    Public Property Items As List(Of ComponentList.ComponentTreeNode)
      Get
        Return Childs
      End Get
      Set(value As List(Of ComponentList.ComponentTreeNode))
        Childs = value
      End Set
    End Property

    Public Property Quantity As Decimal?
      Get
        Return Data.Quantity
      End Get
      Set(value As Decimal?)
        Data.Quantity = value
      End Set
    End Property

    Public Property AbsoluteQuantity As Decimal?
      Get
        Return Data.AbsoluteQuantity
      End Get
      Set(value As Decimal?)
        Data.AbsoluteQuantity = value
      End Set
    End Property

    Public Property Format As String
      Get
        Return Data.Format
      End Get
      Set(value As String)
        Data.Format = value
      End Set
    End Property

    Public Property ShowPercent As Common.Enums.NullableBool
      Get
        Return Data.ShowPercent
      End Get
      Set(value As Common.Enums.NullableBool)
        Data.ShowPercent = value
      End Set
    End Property

    Public Property RelativeChildQuantities As Common.Enums.NullableBool
      Get
        Return Data.RelativeChildQuantities
      End Get
      Set(value As Common.Enums.NullableBool)
        Data.RelativeChildQuantities = value
      End Set
    End Property


    Private mTranslations As List(Of BusinessLayer.Interfaces.Model.TranslationDTO)

    ''' <summary>
    ''' Returns the Translations of the first child's matching group entry, which is that same list
    ''' instance and not a copy. With no match, or when that entry's list is Nothing, it returns the
    ''' cached list, which starts as an empty list. Example: Name "Sauce" and a child whose Groups
    ''' contain Description "Sauce" yield that entry's translations.
    ''' </summary>
    Public Overridable Overloads ReadOnly Property Translations As List(Of BusinessLayer.Interfaces.Model.TranslationDTO)
      Get
        If mTranslations Is Nothing Then
          mTranslations = Enumerable.Empty(Of BusinessLayer.Interfaces.Model.TranslationDTO).ToList
        End If

        If Items IsNot Nothing Then
          Dim lItem As ComponentList.ComponentTreeNode = Items.FirstOrDefault(Function(x) x.Data.Groups IsNot Nothing AndAlso x.Data.Groups.Any(Function(g) g.Description = Me.Name))
          If lItem IsNot Nothing Then
            'CopyToTranslation
            Dim lTranslations As List(Of BusinessLayer.Interfaces.Model.TranslationDTO) = lItem.Data.Groups.First(Function(g) g.Description = Me.Name).Translations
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
