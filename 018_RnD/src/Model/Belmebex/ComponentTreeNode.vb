' Models the component tree used for labels. ComponentTreeNode is a plain node holding an
' ISpecificationComponent and its child nodes, and a node with no data acts as the root.
' ComponentGroup is a node whose data is a synthetic SpecificationComponent built from an empty
' component DTO, so its name, quantities, format and percent flags are read from and written to
' that wrapped component. A group's translations are not stored on the group but borrowed from the
' first child that lists a group of the same name.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Actions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces

Namespace Model.Belmebex

    ''' <summary>
    ''' represents the root treenode
    ''' </summary>
    Public Class ComponentTreeNode
        Implements IComponentTreeNode

        ''' <summary>
        ''' Creates a root node: Data stays Nothing, so IsRoot is True.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(aData As ISpecificationComponent)
            Me.Data = aData
        End Sub
        Public Property Data As ISpecificationComponent Implements IComponentTreeNode.Data
        ''' <summary>
        ''' Each node starts with its own empty list, so children can be added without a null check.
        ''' </summary>
        Public Property Childs As List(Of IComponentTreeNode) = New List(Of IComponentTreeNode) Implements IComponentTreeNode.Childs

        Public ReadOnly Property IsRoot As Boolean
            Get
                Return Data Is Nothing
            End Get
        End Property


    End Class
    ''' <summary>
    ''' Represents a component group
    ''' </summary>
    Public Class ComponentGroup
        Implements IComponentGroup

        ''' <summary>
        ''' Both allergen sequences are set to empty, so code walking the group's allergens gets no
        ''' entries instead of Nothing. Childs is not assigned here, so Items stays Nothing until it
        ''' is set.
        ''' </summary>
        Public Sub New(aAPI As API.IAPI)
            Me.Data = New SpecificationComponent(New ComponentFullDTO With {.DirectAllergens = Enumerable.Empty(Of AllergenDTO)(), .Allergens = Enumerable.Empty(Of AllergenDTO)()}, aAPI)
        End Sub


        ''' <summary>
        ''' Builds the same synthetic data, passing the group's description, quantities, format and
        ''' flags to the component. The given list becomes Childs by reference, so later changes to
        ''' aItems show up in Items.
        ''' </summary>
        Public Sub New(aAPI As API.IAPI, aName As String, aQuantity As [Decimal]?, aAbsoluteQuantity As [Decimal]?, aFormat As String, aShowpercent As Common.Enums.NullableBool, aRelativeChildQuantities As Common.Enums.NullableBool, aItems As List(Of IComponentTreeNode))
            Me.Data = New SpecificationComponent(New ComponentFullDTO With {.DirectAllergens = Enumerable.Empty(Of AllergenDTO)(), .Allergens = Enumerable.Empty(Of AllergenDTO)()}, aAPI, aName, aQuantity, aAbsoluteQuantity, aFormat, aShowpercent, aRelativeChildQuantities)
            Me.Childs = aItems
        End Sub
        Public Property Data As ISpecificationComponent Implements IComponentTreeNode.Data
        Public Property Childs As List(Of IComponentTreeNode) Implements IComponentTreeNode.Childs

        Public ReadOnly Property Name() As String Implements IComponentGroup.Name
            Get
                Return Data.Description
            End Get
        End Property

        ''' <summary>
        ''' Items is another name for Childs; both read and write the same list reference.
        ''' </summary>
        Public Property Items() As List(Of IComponentTreeNode) Implements IComponentGroup.Items
            Get
                Return Me.Childs
            End Get
            Set(value As List(Of IComponentTreeNode))
                Me.Childs = value
            End Set
        End Property

        ''' <summary>
        ''' Quantity, AbsoluteQuantity and ShowPercent pass straight through, so setting them
        ''' changes the wrapped SpecificationComponent.
        ''' </summary>
        Public Property Quantity() As [Decimal]? Implements IComponentGroup.Quantity
            Get
                Return Data.Quantity
            End Get
            Set(value As [Decimal]?)
                DirectCast(Data, ISpecificationComponent).Quantity = value
            End Set
        End Property

        Public Property AbsoluteQuantity() As [Decimal]? Implements IComponentGroup.AbsoluteQuantity
            Get
                Return Data.AbsoluteQuantity
            End Get
            Set(value As [Decimal]?)
                DirectCast(Data, ISpecificationComponent).AbsoluteQuantity = value
            End Set
        End Property

        Public ReadOnly Property Format() As String Implements IComponentGroup.Format
            Get
                Return Data.Format
            End Get
        End Property

        Public Property ShowPercent() As Common.Enums.NullableBool Implements IComponentGroup.ShowPercent
            Get
                Return Data.ShowPercent
            End Get
            Set(value As Common.Enums.NullableBool)
                DirectCast(Data, ISpecificationComponent).ShowPercent = value
            End Set
        End Property

        Public ReadOnly Property RelativeChildQuantities() As Common.Enums.NullableBool Implements IComponentGroup.RelativeChildQuantities
            Get
                Return Data.RelativeChildQuantities
            End Get
        End Property

        Private mTranslations As List(Of TranslationDTO)

        ''' <summary>
        ''' Each read rescans Items for the first child whose Data.Groups has a group with
        ''' Description equal to Name. If that group has translations, its list replaces the cached
        ''' one. If no child matches, or Items is Nothing, the list from an earlier read is
        ''' returned; on the first read that is a new empty list. Example: a group named Spices
        ''' whose second child belongs to a group Spices with two translations returns those two.
        ''' </summary>
        Public Overridable ReadOnly Property Translations As List(Of TranslationDTO) Implements IComponentGroup.Translations
            Get
                If mTranslations Is Nothing Then mTranslations = New List(Of TranslationDTO)

                If Items IsNot Nothing Then
                    Dim lTranslationSource As IComponentTreeNode = Items.FirstOrDefault(Function(x) x.Data.Groups IsNot Nothing AndAlso x.Data.Groups.Any(Function(g) g.Description = Name))

                    If lTranslationSource IsNot Nothing Then
                        Dim lTranslations As List(Of TranslationDTO) = lTranslationSource.Data.Groups.First(Function(g) g.Description = Name).Translations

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
