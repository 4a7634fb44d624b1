' Presents a component function as a tree node. Every quantity, format and display setting is read
' from and written to the wrapped Data component, and Items is another name for the Childs list.
' Both constructors build Data from a component DTO whose allergen sequences are empty.
' Translations looks for a matching function on the child components and caches the list it last
' found.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.API
Imports RnD.Customizations.Belmebex.Model
Imports RnD.Model
Imports RnD.Model.Belmebex
Imports RnD.Common.Enums

Namespace Model.Belmebex
Public Class ComponentFunction
    Implements IComponentFunction

    Public Property Data As ISpecificationComponent Implements IComponentTreeNode.Data

    Public Property Childs As List(Of IComponentTreeNode) Implements IComponentTreeNode.Childs
    Public Sub New(aAPI As IAPI)
        ' Childs stays Nothing here, and Translations handles that through the null-conditional
        ' lookup on Items.
        Data = New SpecificationComponent(New ComponentFullDTO() With {.DirectAllergens = Enumerable.Empty(Of AllergenDTO), .Allergens = Enumerable.Empty(Of AllergenDTO)}, aAPI)
    End Sub
    Public Sub New(aAPI As IAPI, aName As String, aQuantity As Decimal?, aAbsoluteQuantity As Decimal?, aFormat As String, aShowpercent As NullableBool, aRelativeChildQuantities As NullableBool, aItems As List(Of IComponentTreeNode))
        Data = New SpecificationComponent(New ComponentFullDTO() With {.DirectAllergens = Enumerable.Empty(Of AllergenDTO), .Allergens = Enumerable.Empty(Of AllergenDTO)}, aAPI, aName, aQuantity, aAbsoluteQuantity, aFormat, aShowpercent, aRelativeChildQuantities)
        ' The caller's list is stored by reference, so later changes to it show through both Items
        ' and Childs.
        Childs = aItems
    End Sub

    Public ReadOnly Property Name As String Implements IComponentFunction.Name
        Get
            Return Data.Description
        End Get
    End Property

    ''' <summary>
    ''' Items and Childs share one backing list, so setting either one replaces it for both.
    ''' </summary>
    Public Property Items As List(Of IComponentTreeNode) Implements IComponentFunction.Items
        Get
            Return Childs
        End Get
        Set(value As List(Of IComponentTreeNode))
            Childs = value
        End Set
    End Property

    Public Property Quantity As Decimal? Implements IComponentFunction.Quantity
        Get
            Return Data.Quantity
        End Get
        Set(value As Decimal?)
            Data.Quantity = value
        End Set
    End Property
    Public Property AbsoluteQuantity As Decimal? Implements IComponentFunction.AbsoluteQuantity
        Get
            Return Data.AbsoluteQuantity
        End Get
        Set(value As Decimal?)
            Data.AbsoluteQuantity = value
        End Set
    End Property

    Public ReadOnly Property Format As String Implements IComponentFunction.Format
        Get
            Return Data.Format
        End Get
    End Property

    Public Property ShowPercent As NullableBool Implements IComponentFunction.ShowPercent
        Get
            Return Data.ShowPercent()
        End Get
        Set(value As NullableBool)
            Data.ShowPercent() = value
        End Set
    End Property

    Public ReadOnly Property RelativeChildQuantities As NullableBool Implements IComponentFunction.RelativeChildQuantities
        Get
            Return Data.RelativeChildQuantities
        End Get
    End Property

''' <summary>
''' Cache for Translations: it is created empty on the first read and replaced whenever a matching
''' child function with translations is found.
''' </summary>
Private mTranslations As List(Of TranslationDTO)

Public Overridable ReadOnly Property Translations As List(Of TranslationDTO) Implements IComponentFunction.Translations
    Get
        If mTranslations Is Nothing Then
            mTranslations = New List(Of TranslationDTO)
        End If

        ' Finds the first child whose Data lists a function described exactly like this node's
        ' Name, which is its Data.Description. Children with no Functions are skipped.
        Dim CompTree = Items?.FirstOrDefault(Function(x) x.Data.Functions IsNot Nothing AndAlso x.Data.Functions.Any(Function(g) g.Description = Name))

        If CompTree IsNot Nothing Then
            ' Takes the first matching function of that child. If several children match, only the
            ' first child is consulted.
            Dim CompFunc = CompTree.Data.Functions.First(Function(g) g.Description = Name).Translations
            ' When there is no match, or the match has no Translations, the previously cached list
            ' is returned, so an earlier match keeps being returned after the children change.
            If CompFunc IsNot Nothing Then
                mTranslations = CompFunc
            End If
        End If

        Return mTranslations
    End Get
End Property

End Class
End Namespace
