' Maps a row keyed first by UNIQUE_ID and then by AL, carrying an IS_DIRECT text value and an
' overridable link to its related RndvEnIiComp.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvEnIiCompAl
    Inherits BaseEntity
    Implements IEventRules, Common.IEntity

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    <EntityKey(1)>
    Public Property UNIQUE_ID() As Decimal

    ''' <summary> 
    ''' eOptions_Field_INTEGER_NORMAL[0] () 
    ''' </summary>
    <EntityKey(2)>
    Public Property AL() As Decimal

    ''' <summary> 
    ''' eOptions_Field_CHARACTER_NORMAL[0] () 
    ''' </summary>
    Public Property IS_DIRECT() As String

    Public Overridable Property RndvEnIiComp() As RndvEnIiComp

    Public Overrides Function ToString() As String
        ' The text form comes from the shared RnDConnection helper rather than from this class's
        ' own fields, so changes to how entities print belong there.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
