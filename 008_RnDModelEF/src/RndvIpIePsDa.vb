' Defines an auditable entity with a twelve-part decimal key, plus a plainer audit detail type
' keyed by five fields. The HistoryTable and HistoryDetails attributes tie RndvIpIePsDa to
' RndvIpHs and to RndvIpIePsAuHsDetails. Through IHasAuditableEntity it offers itself as the
' IAuditable whose WHAT, TR_SEQ and EV_SEQ describe the change. Its WHAT value is guarded so that
' the DA marker, once set, is kept.
Imports RnD.Common
Imports RnD.Common.Enums
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvIpHs))>
<HistoryDetails(GetType(RndvIpIePsAuHsDetails))>
Partial Public Class RndvIpIePsDa
    Inherits BaseEntity
    Implements IEntity,
                IAuditable,
                IHasAuditableEntity

    ''' <summary>
    ''' Backing store for WHAT, declared as a private property rather than a field; it is Nothing
    ''' until WHAT is first assigned.
    ''' </summary>
    Private Property mWHAT As String

    <RnD.Model.EF.Attributes.EntityKey(1)>
    Public Property IP As Decimal
    <RnD.Model.EF.Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    <RnD.Model.EF.Attributes.EntityKey(3)>
    Public Property IE As Decimal
    <RnD.Model.EF.Attributes.EntityKey(4)>
    Public Property IE_VERSION As Decimal
    <RnD.Model.EF.Attributes.EntityKey(5)>
    Public Property IE_SEQ As Decimal
    <RnD.Model.EF.Attributes.EntityKey(6)>
    Public Property PR As Decimal
    <RnD.Model.EF.Attributes.EntityKey(7)>
    Public Property PR_VERSION As Decimal
    <RnD.Model.EF.Attributes.EntityKey(8)>
    Public Property PR_SEQ As Decimal
    <RnD.Model.EF.Attributes.EntityKey(9)>
    Public Property LY As Decimal
    <RnD.Model.EF.Attributes.EntityKey(10)>
    Public Property LY_VERSION As Decimal
    <RnD.Model.EF.Attributes.EntityKey(11)>
    Public Property SEQ As Decimal
    <RnD.Model.EF.Attributes.EntityKey(12)>
    Public Property AU As Decimal

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Assignment is refused once the stored value equals the description of What.DA, so a
            ' record marked DA keeps that mark. For example, after WHAT is set to that
            ' description, a later set to any other value is ignored; before that, any value is
            ' accepted.
            If mWHAT <> RnD.Common.Enums.What.DA.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the entity itself, so it serves as its own auditable target.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvIp As RndvIp


    Public Overrides Function ToString() As String
        Return [RnDConnection].GetStringFunction(Me)
    End Function


End Class

Partial Public Class RndvIpIePsHsDetails
    Inherits BaseEntity
    Implements IEntity,
                IExtendedAuditEntity
    ''' <summary>
    ''' Unlike RndvIpIePsAuHsDetails, this five-part key carries no AU or AUSEQ fields.
    ''' </summary>
    <EntityKey(1)>
    Public Property IP As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property IE As Decimal
    <EntityKey(4)>
    Public Property IE_SEQ As Decimal
    <EntityKey(5)>
    Public Property PR_SEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return [RnDConnection].GetStringFunction(Me)
    End Function
End Class
