' Describes one property-level change inside an audit event. It uses the same eight-part EntityKey
' layout as RndvFmPsHs, then TR_SEQ and EV_SEQ, then a single property name with its old and new
' values as text, and ToString defers to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvFmPsHsDetails
Inherits BaseEntity
Implements IEntity, IExtendedAuditEntity

#Region " Properties "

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
Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
''' <summary>
''' Brackets escape the reserved word Property, and the interface member uses the same escaped name.
''' </summary>
Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY
''' <summary>
''' Old and new values are kept as strings whatever the source type.
''' </summary>
Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#End Region ' Properties

#Region " To String "

Public Overrides Function ToString() As String
Return RnDConnection.GetStringFunction(Me)
End Function

#End Region ' To String

End Class
