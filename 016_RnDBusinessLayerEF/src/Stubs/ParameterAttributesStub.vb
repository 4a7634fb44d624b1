' Holds one attribute value of a parameter definition: the attribute with its version and
' sequence, the value text, and the owning definition with its versions.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Namespace Stubs
    Public Class ParameterAttributesStub
        Implements IBaseStub

        ''' <summary>
        ''' Every numeric field is non-nullable, so an unset one reads as 0.
        ''' </summary>
        Property Attribute As Decimal
        Property AttributeVersion As Decimal
        Property AttributeSequence As Decimal
        Property Value() As String
        Property ParameterDefinition As Decimal
        Property ParameterDefinitionVersion As Decimal
        Property PRVersion As Decimal
        Property AUVersion As Decimal
    End Class
End Namespace
