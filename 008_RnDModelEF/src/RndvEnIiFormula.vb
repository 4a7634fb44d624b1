Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' Formula row keyed by ID, EN, IC, ICNODE and IINODE in EntityKey order, so the whole five-part
''' tuple must be unique. The class has no navigation properties, so related rows must be queried by
''' these key values.
''' </summary>
Public Class RndvEnIiFormula
    Inherits BaseEntity
    Implements IEventRules, Common.IEntity

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    <EntityKey(1)>
    Public Property ID() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    <EntityKey(2)>
    Public Property EN() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    <EntityKey(3)>
    Public Property IC() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    <EntityKey(4)>
    Public Property ICNODE() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    <EntityKey(5)>
    Public Property IINODE() As Decimal

    ''' <summary> 
    ''' eOptions_Field_VARCHAR[7] (Nullable, with max length 1024) 
    ''' </summary>
    Public Property CALC_FORMULA() As String

    ''' <summary> 
    ''' eOptions_Field_VARCHAR[7] (Nullable, with max length 1024) 
    ''' </summary>
    Public Property IDENTIFIER() As String

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
