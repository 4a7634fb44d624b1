' Describes one row of standard audit history: an eight-part composite key followed by the who,
' what, when and why fields required by IStandardAuditEntity. The entity has no logic of its own,
' and ToString passes the instance to RnDConnection.GetStringFunction for its text.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvFmPsHs
Inherits BaseEntity
Implements IEntity, IStandardAuditEntity

#Region " Properties "

''' <summary>
''' The EntityKey numbers 1 to 8 give each column's place in the composite key, so all eight
''' together identify a row.
''' </summary>
<EntityKey(1)>
Public Property RQ As Decimal
<EntityKey(2)>
Public Property PR As Decimal
<EntityKey(3)>
Public Property HEADER As String
<EntityKey(4)>
Public Property PR_SEQ As Decimal
<EntityKey(5)>
Public Property IC As Decimal
<EntityKey(6)>
Public Property ICNODE As Decimal
<EntityKey(7)>
Public Property IINODE As Decimal
<EntityKey(8)>
Public Property MAT As Decimal
Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
Public Property WHAT As String Implements IStandardAuditEntity.WHAT
Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
Public Property WHY As String Implements IStandardAuditEntity.WHY
''' <summary>
''' TR_SEQ and EV_SEQ bind to IAuditEntity members, so IAuditEntity must be reachable from the
''' class's implemented interfaces for this to compile.
''' </summary>
Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
''' <summary>
''' Nullable, so a row may carry no language.
''' </summary>
Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#End Region ' Properties

#Region " To String "

Public Overrides Function ToString() As String
Return RnDConnection.GetStringFunction(Me)
End Function

#End Region ' To String

End Class
