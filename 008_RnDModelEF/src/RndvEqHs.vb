' Defines the header row that RndvEqEq and RndvEqEqTp both name as their history table, keyed by
' EQ and VERSION, and a detail row type with the same two key parts. The header records who acted,
' the action code, when and why, plus TR_SEQ and EV_SEQ, which the detail row types also carry.
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.History

Public Class RndvEqHs
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IStandardAuditEntity

    <EntityKeyAttribute(1)> _
    Public Overloads Property EQ As Decimal
    <EntityKeyAttribute(2)> _
    Public Overloads Property VERSION As Decimal
    Public Overloads Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO
    Public Overloads Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Overloads Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT
    Public Overloads Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the offset alongside the time, so log dates written from different time
    ''' zones stay comparable.
    ''' </summary>
    Public Overloads Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
    Public Overloads Property WHY As String Implements Common.History.IStandardAuditEntity.WHY
    Public Overloads Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ
    Public Overloads Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ
    Public Overloads Property [DETAILS] As String Implements Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' LANG_ID is nullable, so a header row can exist without a language.
    ''' </summary>
    Public Overloads Property LANG_ID As Decimal? Implements Common.History.IStandardAuditEntity.LANG_ID

#Region " To string "

    ''' <summary>
    ''' ToString delegates to RnDConnection.GetStringFunction, as every class in these files does.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class

''' <summary>
''' Holds one changed property as PROPERTY with OLD_VALUE and NEW_VALUE strings, keyed only by EQ
''' and VERSION with no third key part.
''' </summary>
Public Class RndvEqHsDetails
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IExtendedAuditEntity

    <EntityKeyAttribute(1)> _
    Public Overloads Property EQ As Decimal
    <EntityKeyAttribute(2)> _
    Public Overloads Property VERSION As Decimal
    Public Overloads Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Overloads Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Overloads Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Overloads Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Overloads Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
