' Defines two audit record entities stored by the data context. RndvAlHs holds one audit event:
' who, what, when (LOGDATE), why, transaction and event sequence numbers, free-text details and an
' optional language. RndvAlHsDetails holds one property change as a property name with its old and
' new value, plus its own transaction and event sequence numbers. Both take their single key from
' AL, and both build ToString through RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>
''' Standard audit row; only WHAT, WHO and similar members bound to IStandardAuditEntity are reached
''' through that interface by the context's history saving.
''' </summary>
Public Class RndvAlHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

#Region "Scalar Property"
    ''' <summary>
    ''' AL is the only member marked as key, so it alone identifies a row.
    ''' </summary>
    <EntityKey(1)>
    Public Property AL As Decimal
    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    Public Property LANG_ID As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID
#End Region

    ''' <summary>
    ''' Text form comes from the context's shared formatter rather than from the properties listed
    ''' here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class

''' <summary>
''' Extended audit row holding one property change, added and saved alongside the standard rows.
''' </summary>
Public Class RndvAlHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Scalar Property"
    ''' <summary>
    ''' AL is this entity's only marked key.
    ''' </summary>
    <EntityKey(1)>
    Public Property AL As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
