' Entity for field-level audit details keyed by PL, IC and ICNODE. Each row, tied to a transaction
' and event by TR_SEQ and EV_SEQ, names one changed property and holds its old and new values as
' strings. It implements IExtendedAuditEntity as RndvPlHsDetails does, but with a three-part key.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPlIcHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Primary Keys"

    <EntityKey(1)>
    Public Property PL As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal

#End Region ' Primary Keys

#Region "Extended Auditing Properties"

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' Bracketed because Property is a reserved word; the interface member it implements is also
    ''' named PROPERTY.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#End Region ' Extended Auditing Properties

#Region " Overrides "

    Public Overrides Function ToString() As String
        Return RnD.Model.EF.RnDConnection.GetStringFunction(Me)
    End Function

#End Region ' Overrides

End Class
