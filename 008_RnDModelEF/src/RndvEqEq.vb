' Defines an auditable record keyed by EQ, VERSION and EQ_CHILD, and the detail row type for its
' changes. Its class attributes name RndvEqHs as its history table and RndvEqEqHsDetails as its
' detail table. Both history types carry the same TR_SEQ and EV_SEQ numbers as the record.
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.History

<HistoryTable(GetType(RndvEqHs)), HistoryDetails(GetType(RndvEqEqHsDetails))> _
Public Class RndvEqEq
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity

    <EntityKeyAttribute(1)> _
    Public Overloads Property EQ As Decimal
    <EntityKeyAttribute(2)> _
    Public Overloads Property VERSION As Decimal
    <EntityKeyAttribute(3)> _
    Public Overloads Property EQ_CHILD As Decimal
    Public Overloads Property EQ_CHILD_VERSION As Decimal?
    Private Property mWHAT As String
    Public Overloads Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' The setter latches: while the stored value differs from the SaveHistory description,
            ' any value replaces it, but once that description is stored every later assignment is
            ' ignored, so setting SaveHistory and then another code leaves SaveHistory in place.
            If Me.mWHAT <> Common.Enums.What.SaveHistory.GetDescription Then
                Me.mWHAT = value
            End If
        End Set
    End Property
    Public Overloads Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Overloads Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Overloads Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    Public Overloads Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the instance itself, so callers reaching it through IHasAuditableEntity get this
    ''' same object and its WHAT and sequence values.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Both navigation properties are Overridable so Entity Framework can override them in proxy
    ''' types, and both point at RndvEq records.
    ''' </summary>
    Public Overridable Property RndvEq As RndvEq
    Public Overridable Property RndvEqChild As RndvEq

#Region " To string "

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class

''' <summary>
''' Holds one changed property as PROPERTY with OLD_VALUE and NEW_VALUE strings, under the record's
''' three key parts plus TR_SEQ and EV_SEQ.
''' </summary>
Public Class RndvEqEqHsDetails
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IExtendedAuditEntity

    <EntityKeyAttribute(1)> _
    Public Overloads Property EQ As Decimal
    <EntityKeyAttribute(2)> _
    Public Overloads Property VERSION As Decimal
    <EntityKeyAttribute(3)> _
    Public Overloads Property EQ_CHILD As Decimal
    Public Overloads Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Overloads Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Overloads Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Overloads Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Overloads Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
