' Describes one component in a specification's component tree. Each component has a decimal
' Identifier and an optional ParentIdentifier that places it under another component. It also
' carries quantities, group and function data, allergens, synonyms and translations. Allergens are
' added as objects and removed by decimal id, and values are set by property name through two
' SetValue overloads.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces
Imports RnD.Model.Belmebex

Namespace Model

    Public Interface ISpecificationComponent
        Inherits IStandardCustomizationObject

        ReadOnly Property Id As Nullable(Of Decimal)
        ReadOnly Property ShortDescription As String
        ReadOnly Property Description As String
        ReadOnly Property Version As Nullable(Of Decimal)
        ReadOnly Property Status As Nullable(Of Decimal)
        ReadOnly Property StatusDescription As String
        ReadOnly Property IsActive As NullableBool
        ReadOnly Property OrderNumber As Nullable(Of Decimal)
        ReadOnly Property ParentIdentifier As Nullable(Of Decimal)
        ReadOnly Property Identifier As Decimal
        ReadOnly Property Format As String

        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
        ''' <summary>
        ''' Direct allergens are listed apart from the full Allergens collection. Both are
        ''' read-only, so this interface changes them only through AddAllergen and RemoveAllergen.
        ''' </summary>
        ReadOnly Property DirectAllergens As IReadOnlyCollection(Of Belmebex.IAllergen)
        ReadOnly Property Allergens As IReadOnlyCollection(Of Belmebex.IAllergen)
        ReadOnly Property Synonyms As IReadOnlyCollection(Of Belmebex.ISynonym)

        Property Quantity As Decimal?
        Property GroupName As String
        Property ShowPercent As NullableBool
        Property AbsoluteQuantity As Decimal?
        ReadOnly Property FunctionName As String
        ReadOnly Property QuantitiesRelativeToGroup As NullableBool
        ReadOnly Property QuantitiesRelativeToFunction As NullableBool
        ReadOnly Property RelativeChildQuantities As NullableBool
        ReadOnly Property ShowFunctionPercent As NullableBool
        ReadOnly Property ShowGroupPercent As NullableBool
        ReadOnly Property StringQuantity As String
        ReadOnly Property SynonymID As Nullable(Of Decimal)
        ReadOnly Property Groups As IEnumerable(Of ComponentGroupDTO)
        ReadOnly Property Functions As IEnumerable(Of ComponentFunctionDTO)
        ReadOnly Property Translations As List(Of TranslationDTO)

        Sub AddAllergen(ByVal aAllergenToAdd As IAllergen)
        Sub RemoveAllergen(ByVal aAllergenID As Decimal)

        ''' <summary>
        ''' The target property is named by a string, so a misspelt name is not caught at compile
        ''' time. One overload takes a number with a string, the other a NullableBool.
        ''' </summary>
        Sub SetValue(ByVal aNumericValue As Decimal?, ByVal aStringValue As String, ByVal aProperty As String)
        Sub SetValue(ByVal aBoolValue As NullableBool, ByVal aProperty As String)

    End Interface

End Namespace
