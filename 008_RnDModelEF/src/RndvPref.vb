' Maps one preference entry, keyed by type, name and sequence, whose value is held as a string.
Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Diagnostics.CodeAnalysis
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPref
    Inherits BaseEntity
    Implements IEntity

    <EntityKey(1)>
    Public Property PREF_TP As String
    <EntityKey(2)>
    Public Property PREF_NAME As String
    ''' <summary>
    ''' SEQ as the third key part lets one type and name hold several values.
    ''' </summary>
    <EntityKey(3)>
    Public Property SEQ As Decimal
    Public Property PREF_VALUE As String
    Public Property APPLICABLE_OBJ As String
    Public Property CATEGORY As String
    Public Property DESCRIPTION As String
    ''' <summary>
    ''' Text form comes from RnDConnection.GetStringFunction, as in the other entities here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
