' Defines an auditable record keyed by EQ, VERSION, EQ_TP and SEQ, and the detail row type for its
' changes. Like RndvEqEq, it uses RndvEqHs as its history table, but it writes property changes to
' RndvEqEqTpHsDetails, whose key has EQ, VERSION and EQ_TP only. Its WHAT, sequence and history
' members behave as in RndvEqEq.
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.History

<HistoryTable(GetType(RndvEqHs)), HistoryDetails(GetType(RndvEqEqTpHsDetails))> _
Public Class RndvEqEqTp
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity

    <EntityKeyAttribute(1)> _
    Public Overloads Property EQ As Decimal
    <EntityKeyAttribute(2)> _
    Public Overloads Property VERSION As Decimal
    <EntityKeyAttribute(3)> _
    Public Overloads Property EQ_TP As Decimal
    ''' <summary>
    ''' SEQ is the fourth key part, so one EQ, VERSION and EQ_TP combination can hold several rows
    ''' that differ only by SEQ.
    ''' </summary>
    <EntityKeyAttribute(4)> _
    Public Overloads Property SEQ As Decimal
    Private Property mWHAT As String
    Public Overloads Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the SaveHistory description, this check blocks every later
            ' assignment, so the marker survives any code that sets WHAT afterward.
            If Me.mWHAT <> Common.Enums.What.SaveHistory.GetDescription Then
                Me.mWHAT = value
            End If
        End Set
    End Property
    Public Overloads Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Overloads Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Overloads Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' Each new instance starts with history enabled until EnableHistory is set to False.
    ''' </summary>
    Public Overloads Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Overridable so Entity Framework can override these navigation properties in proxy types; one
    ''' points at RndvEqTp, the other at RndvEq.
    ''' </summary>
    Public Overridable Property RndvEqTp As RndvEqTp
    Public Overridable Property RndvEq As RndvEq

#Region " To string "

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class

''' <summary>
''' Holds one changed property as PROPERTY with OLD_VALUE and NEW_VALUE strings, tagged with the
''' TR_SEQ and EV_SEQ numbers of the change.
''' </summary>
Public Class RndvEqEqTpHsDetails
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IExtendedAuditEntity

    <EntityKeyAttribute(1)> _
    Public Overloads Property EQ As Decimal
    <EntityKeyAttribute(2)> _
    Public Overloads Property VERSION As Decimal
    <EntityKeyAttribute(3)> _
    Public Overloads Property EQ_TP As Decimal
    Public Overloads Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Overloads Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Overloads Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Overloads Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Overloads Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
