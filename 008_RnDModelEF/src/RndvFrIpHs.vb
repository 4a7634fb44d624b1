' Entity class for one standard audit record keyed by FR, FR_VERSION, CONTEXT and SEQ, the same
' shape as RndvFrHs plus a SEQ key part. It records who acted, what was done, when, why and
' free-text details, all exposed through IStandardAuditEntity. ToString hands the whole object to
' RnDConnection.GetStringFunction.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Model.EF.Attributes

Public Class RndvFrIpHs
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IStandardAuditEntity

#Region "Entity properties"

    <EntityKeyAttribute(1)>
    Public Property FR() As Decimal
    <EntityKeyAttribute(2)>
    Public Property FR_VERSION() As Decimal
    <EntityKeyAttribute(3)>
    Public Property CONTEXT() As Decimal
    <EntityKeyAttribute(4)>
    Public Property SEQ() As Decimal
    ''' <summary>
    ''' Fields from here on carry no EntityKeyAttribute; WHO and WHAT each pair with a separate
    ''' description string.
    ''' </summary>
    Public Property WHO() As Decimal Implements RnD.Common.History.IStandardAuditEntity.Who
    Public Property WHO_DESCRIPTION() As String Implements RnD.Common.History.IStandardAuditEntity.Who_Description
    Public Property WHAT() As String Implements RnD.Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION() As String Implements Common.History.IStandardAuditEntity.What_Description
    Public Property LOGDATE() As DateTimeOffset Implements RnD.Common.History.IStandardAuditEntity.Logdate
    Public Property WHY() As String Implements RnD.Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ() As Decimal Implements Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements Common.History.IAuditEntity.EV_SEQ
    Public Property DETAILS() As String Implements Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so Nothing is a valid value when no language is set.
    ''' </summary>
    Public Property LANG_ID() As Decimal? Implements Common.History.IStandardAuditEntity.LANG_ID

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
