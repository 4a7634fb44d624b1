' Holds one language-specific VALUE for a parent RndvRtStAu row under a seven-part Decimal key
' ending in LANG_ID, so a parent key has at most one row per language. The row serves as its own
' audited object, exposes the parent through ParentEntity, and keeps the delete state in WHAT once
' it has been set.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Linq.Expressions
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

''' <summary>
''' The shared RndvRtHs type is named together with this class's own details type
''' RndvRtStAuHsDetails.
''' </summary>
<HistoryTable(GetType(RndvRtHs))>
<HistoryDetails(GetType(RndvRtStAuHsDetails))>
Public Class RndvRtStAuLang
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IAuditable
    Implements IHasAuditableEntity, RnD.Common.Interfaces.ILanguageEntityHasValue

    <Attributes.EntityKey(1)>
    Public Property RT As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    <Attributes.EntityKey(3)>
    Public Property ST As Decimal
    <Attributes.EntityKey(4)>
    Public Property SEQ As Decimal
    <Attributes.EntityKey(5)>
    Public Property AU As Decimal
    <Attributes.EntityKey(6)>
    Public Property AUSEQ As Decimal
    ''' <summary>
    ''' As the final key part, LANG_ID separates translations that share the six parent key columns.
    ''' </summary>
    <Attributes.EntityKey(7)>
    Public Property LANG_ID As Decimal Implements RnD.Common.Interfaces.ILanguageEntityHasValue.LanguageId
    Property VALUE As String Implements RnD.Common.Interfaces.ILanguageEntityHasValue.Value


    ''' <summary>
    ''' Returns the RndvRtStAu navigation property as it stands; it is Nothing while that property
    ''' is unset.
    ''' </summary>
    Public ReadOnly Property ParentEntity As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return Me.RndvRtStAu
        End Get
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' A delete mark cannot be overwritten: after WHAT holds What.Delete's description,
            ' setting it to any other mark leaves the delete description in place.
            If mWHAT <> RnD.Common.Enums.What.Delete.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ

    ''' <summary>
    ''' Starts True, so history is written for this row unless a caller disables it.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements RnD.Common.History.IAuditable.EnableHistory

    ''' <summary>
    ''' Returns Me, so audit data comes from this row and not from ParentEntity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvRtStAu As RndvRtStAu

    ''' <summary>
    ''' Text conversion is handled by the shared RnDConnection.GetStringFunction helper, the same
    ''' call made by the other three language classes.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
