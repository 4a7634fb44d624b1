' Holds one audit history row for the record with a given UC and VERSION. It exposes the standard
' audit fields through IStandardAuditEntity, so code written against that interface can read this
' row without knowing the concrete type.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvUcHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    ''' <summary>
    ''' UC and VERSION are the only properties marked as key parts, numbered 1 and 2.
    ''' </summary>
    <EntityKey(1)>
    Public Property UC As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' This is nullable here, unlike LANG_ID in RndvUcLang, where it is a key part.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
