' Carries a standard audit header row identified by five EntityKey properties, RQ, MAT_UNIQUE_ID,
' PC, LO and PC_TYPE_ID, numbered 1 to 5. The IStandardAuditEntity members hold the who, what,
' when, why and details of the entry, and TR_SEQ and EV_SEQ fulfil IAuditEntity.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvFmMatPriceHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    ''' <summary>
    ''' Empty parameterless constructor; every key and audit property keeps its default until set.
    ''' </summary>
    Public Sub New()
    End Sub
    <EntityKey(1)>
    Public Property RQ As Decimal
    <EntityKey(2)>
    Public Property MAT_UNIQUE_ID As Decimal
    <EntityKey(3)>
    Public Property PC As Decimal
    <EntityKey(4)>
    Public Property LO As Decimal
    <EntityKey(5)>
    Public Property PC_TYPE_ID As Decimal

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY

    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, unlike the key and sequence columns, so an entry may have no language id.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

    ''' <summary>
    ''' Passes the whole instance to RnDConnection.GetStringFunction instead of building the text
    ''' here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
