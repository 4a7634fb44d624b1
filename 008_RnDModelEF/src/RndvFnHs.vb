' Describes one row of standard audit history keyed by FN alone. It carries the who, what, when
' and why fields of IStandardAuditEntity plus the TR_SEQ and EV_SEQ pair bound to IAuditEntity,
' and ToString passes the instance to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvFnHs
Inherits BaseEntity
Implements IEntity, IStandardAuditEntity

#Region " Properties "

''' <summary>
''' There is only one EntityKey, numbered 1, so FN by itself forms the key.
''' </summary>
<EntityKey(1)>
Public Property FN As Decimal
Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
Public Property WHAT As String Implements IStandardAuditEntity.WHAT
Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
''' <summary>
''' DateTimeOffset keeps the offset together with the logged time.
''' </summary>
Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
Public Property WHY As String Implements IStandardAuditEntity.WHY
Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#End Region ' Properties

#Region " To String "

Public Overrides Function ToString() As String
Return RnDConnection.GetStringFunction(Me)
End Function

#End Region ' To String

End Class
