' Records one changed property of an RndvPpSpb entry, the type that class names in its
' HistoryDetails attribute: PROPERTY, OLD_VALUE and NEW_VALUE, with the TR_SEQ and EV_SEQ of the
' change, all set through IExtendedAuditEntity.
Imports RnD.Model.EF.Attributes

Public Class RndvPpSpbHsDetails
    Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IExtendedAuditEntity

#Region "Entity properties"

    <EntityKey(1)>
    Public Property PP As Decimal


    <EntityKey(2)>
    Public Property VERSION As Decimal

    ''' <summary>
    ''' Each detail row copies the whole context into its key, so rows for different contexts of the
    ''' same PP, VERSION, PR and SEQ stay apart.
    ''' </summary>
    <EntityKey(3)>
    Public Property CONTEXT As Decimal

    <EntityKey(4)>
    Public Property CONTEXT_KEY1 As String

    <EntityKey(5)>
    Public Property CONTEXT_KEY2 As String

    <EntityKey(6)>
    Public Property CONTEXT_KEY3 As String

    <EntityKey(7)>
    Public Property CONTEXT_KEY4 As String

    <EntityKey(8)>
    Public Property CONTEXT_KEY5 As String

    <EntityKey(9)>
    Public Property PR As Decimal

    <EntityKey(10)>
    Public Property SEQ As Decimal

    ''' <summary>
    ''' TR_SEQ and EV_SEQ are not key parts; they tie the row to a change rather than identify it.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region

#Region "Overriden Methods"

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
#End Region

End Class
