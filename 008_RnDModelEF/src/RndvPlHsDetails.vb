' Entity for a field-level audit detail keyed by PL. For one transaction and event, given by
' TR_SEQ and EV_SEQ, it records which property changed and its old and new values as text, through
' IExtendedAuditEntity.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPlHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Primary Keys"

    <EntityKey(1)>
    Public Property PL As Decimal

#End Region ' Primary Keys

#Region "Extended Auditing Properties"

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The name is bracketed because Property is a reserved word in Visual Basic.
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
