' Holds a reference string and an object type for an IE version and takes part in auditing. Its
' attributes name RndvIeHs as the history table and RndvIeReferenceHsDetails for change details.
' It also returns itself as its own auditable entity.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports System

Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvIeHs))>
<HistoryDetails(GetType(RndvIeReferenceHsDetails))>
Public Class RndvIeReference
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    <EntityKey(1)>
    Public Property IE As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property REFERENCE As String
    Public Property OBJECT_TYPE As String

    Private Property mWHAT As String

    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The value is sticky: once WHAT holds the description of What.DvIeEIsUpdatedViaICE,
            ' later assignments are ignored, so setting WHAT to another value leaves that
            ' description in place. Any other current value is overwritten as normal.
            If Not (mWHAT = Global.RnD.Common.Enums.What.DvIeEIsUpdatedViaICE.GetDescription()) Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History recording is on by default for each new instance unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvIe As RndvIe

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
