' Maps one row that links a PR version to a CY version under a context and up to five string
' context keys. The row serves as its own audit record. HistoryTable names RndvPrHs as its history
' type, and WHAT, TR_SEQ and EV_SEQ carry the event data for that history.
Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Diagnostics.CodeAnalysis
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvPrHs))>
Public Class RndvPrCy
    Inherits BaseEntity
    Implements IHasAuditableEntity, IAuditable

    ''' <summary>
    ''' Ordinals 1 to 10 on these properties give each part's position in one composite key, and all
    ''' ten together identify a row.
    ''' </summary>
    <EntityKey(1)>
    Public Property PR As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property CY As Decimal
    <EntityKey(4)>
    Public Property CY_VERSION As Decimal
    <EntityKey(5)>
    Public Property CONTEXT As Decimal

    <EntityKey(6)>
    Public Property CONTEXT_KEY1 As String

    <EntityKey(7)>
    Public Property CONTEXT_KEY2 As String

    <EntityKey(8)>
    Public Property CONTEXT_KEY3 As String

    <EntityKey(9)>
    Public Property CONTEXT_KEY4 As String

    <EntityKey(10)>
    Public Property CONTEXT_KEY5 As String
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            If mWHAT = RnD.Common.Enums.What.EV_DETAILS.GetDescription Then
                Exit Property
            End If
            mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
    ''' <summary>
    ''' Starts True, so history is kept unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns Me, so audit code reads WHAT, TR_SEQ and EV_SEQ from this same instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvContext As RndvContext

End Class
