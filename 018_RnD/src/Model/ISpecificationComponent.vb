Imports RnD.Common.Enums

Namespace Model
''' <summary>
''' Represents a Specification Component
''' </summary>
Public Interface ISpecificationComponent
#Region " Properties "
    ''' <summary>
    ''' Gets the Component Identifier
    ''' </summary>
    ReadOnly Property ID As Decimal?

    ''' <summary>
    ''' Gets the Component Short Description
    ''' </summary>
    ReadOnly Property ShortDescription As String

    ''' <summary>
    ''' Gets the Component Description
    ''' </summary>
    ReadOnly Property Description As String

    ''' <summary>
    ''' Gets the Component Version
    ''' </summary>
    ReadOnly Property Version As Decimal?

    ''' <summary>
    ''' Gets the Component Status
    ''' </summary>
    ReadOnly Property Status As Decimal?

    ''' <summary>
    ''' Gets the Component Status Description
    ''' </summary>
    ReadOnly Property StatusDescription As String

    ''' <summary>
    ''' Gets the IsActive flag of the Component
    ''' </summary>
    ReadOnly Property IsActive As NullableBool

    ''' <summary>
    ''' Gets the Order Number
    ''' </summary>
    ReadOnly Property OrderNumber As Decimal?

    ''' <summary>
    ''' Gets the parent Identifier
    ''' </summary>
    ReadOnly Property ParentIdentifier As Decimal?

    ''' <summary>
    ''' Gets the Identifier
    ''' </summary>
    ReadOnly Property Identifier As Decimal

    ''' <summary>
    ''' Gets attribute format
    ''' </summary>
    ReadOnly Property Format As String

    ''' <summary>
    ''' Gets the attributes of the Component
    ''' </summary>
    ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)

    ''' <summary>
    ''' Gets the Direct Allergens of the Component
    ''' </summary>
    ReadOnly Property DirectAllergens As IReadOnlyCollection(Of IAllergen)

    ''' <summary>
    ''' Gets the Allergens of the Component
    ''' </summary>
    ReadOnly Property Allergens As IReadOnlyCollection(Of IAllergen)

    ''' <summary>
    ''' Gets the Synonyms of the Component
    ''' </summary>
    ReadOnly Property Synonyms As IReadOnlyCollection(Of ISynonym)

    ''' <summary>
    ''' Gets and Set the Quantity of the Component
    ''' </summary>
    Property Quantity As Decimal?

    ''' <summary>
    ''' Gets or Sets the Group Name of the Component
    ''' </summary>
    Property GroupName As String

    ''' <summary>
    ''' Gets or Sets the Show Percent Value
    ''' </summary>
    Property ShowPercent As NullableBool

    ''' <summary>
    ''' Gets and Set the Absolute Quantity of the Component
    ''' </summary>
    Property AbsoluteQuantity As Decimal?

    ''' <summary>
    ''' Gets the Function Name of the Component
    ''' </summary>
    ReadOnly Property FunctionName As String

    ''' <summary>
    ''' Gets the information whether the Component Quantity is relative to its Group or not
    ''' </summary>
    ReadOnly Property QuantitiesRelativeToGroup As NullableBool

    ''' <summary>
    ''' Gets the information whether the Component Quantity is relative to its Function or not
    ''' </summary>
    ReadOnly Property QuantitiesRelativeToFunction As NullableBool

    ''' <summary>
    ''' Gets the information whether the Component Quantity is relative to its Quantity or not
    ''' </summary>
    ReadOnly Property RelativeChildQuantities As NullableBool

    ''' <summary>
    ''' Gets the information whether the Component Quantity Percent is shown or not for its Function
    ''' </summary>
    ReadOnly Property ShowFunctionPercent As NullableBool

    ''' <summary>
    ''' Gets the information whether the Component Quantity Percent is shown or not for its Group
    ''' </summary>
    ReadOnly Property ShowGroupPercent As NullableBool

    ''' <summary>
    ''' Gets and Set the Synonym ID
    ''' </summary>
    Property SynonymID As Decimal?
#End Region

#Region " Methods "
    ''' <summary>
    ''' Adds an Allergen to the Component
    ''' </summary>
    Sub AddAllergen(ByVal aAllergenToAdd As IAllergen)

    ''' <summary>
    ''' Removes an Allergen from the Component
    ''' </summary>
    Sub RemoveAllergen(ByVal aAllergenID As Decimal)
#End Region

End Interface
End Namespace
