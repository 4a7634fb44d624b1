' Entity class for one standard audit record: who acted, what was done, when and why, plus
' free-text DETAILS. Each field is exposed through IStandardAuditEntity, and ToString hands the
' whole object to RnDConnection.GetStringFunction to format it.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Model.EF.Attributes

Public Class RndvFrHs
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IStandardAuditEntity

#Region "Entity properties"

    ''' <summary>
    ''' FR, FR_VERSION and CONTEXT carry EntityKeyAttribute ordinals 1 to 3; the audit fields below
    ''' carry none.
    ''' </summary>
    <EntityKeyAttribute(1)>
    Public Property FR() As Decimal
    <EntityKeyAttribute(2)>
    Public Property FR_VERSION() As Decimal
    <EntityKeyAttribute(3)>
    Public Property CONTEXT() As Decimal

    ''' <summary>
    ''' WHO and WHAT each pair with a separate description string.
    ''' </summary>
    Public Property WHO() As Decimal Implements RnD.Common.History.IStandardAuditEntity.Who
    Public Property WHO_DESCRIPTION() As String Implements RnD.Common.History.IStandardAuditEntity.Who_Description
    Public Property WHAT() As String Implements RnD.Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION() As String Implements Common.History.IStandardAuditEntity.What_Description
    ''' <summary>
    ''' DateTimeOffset keeps the offset alongside the time.
    ''' </summary>
    Public Property LOGDATE() As DateTimeOffset Implements RnD.Common.History.IStandardAuditEntity.Logdate
    Public Property WHY() As String Implements RnD.Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ() As Decimal Implements Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements Common.History.IAuditEntity.EV_SEQ
    Public Property DETAILS() As String Implements Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so a record may carry no language.
    ''' </summary>
    Public Property LANG_ID() As Decimal? Implements Common.History.IStandardAuditEntity.LANG_ID

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
