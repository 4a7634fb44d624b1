' Describes one key inside a context: its numeric context, sequence and key identifiers,
' descriptions, key type, a single Value string, the full list of possible values, the values
' chosen from it, and whether the key is mandatory.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    Public Class ContextKeyDTO
        Inherits BaseDTO

        <MaxRangeDecimal(12)>
        Public Overloads Property [Context] As Decimal

        <MaxLength(40)>
        Public Property ContextDescription As String

        <MaxRangeDecimal(5)>
        Public Overloads Property Sequence As Decimal

        <MaxRangeDecimal(12)>
        Public Property KeyType As ContextKeyType

        <MaxLength(40)>
        Public Overloads Property Description As String

        ''' <summary>
        ''' Nullable, unlike Context and Sequence, so a key number can be left unset.
        ''' </summary>
        <MaxRangeDecimal(12)>
        Public Overloads Property [Key] As Decimal?

        ''' <summary>
        ''' Holds one value as text, next to the AttributeValues list that can hold several selected
        ''' values.
        ''' </summary>
        Public Property Value As String

        ''' <summary>
        ''' List of all possible values.
        ''' </summary>
        Public Property ValueList As IEnumerable(Of String)

        ''' <summary>
        ''' Any selected values.
        ''' </summary>
        Public Property AttributeValues As List(Of String)


        ''' <summary>
        ''' Is this a mandatory key?
        ''' </summary>
        Public Property Mandatory As NullableBool

    End Class
End Namespace
