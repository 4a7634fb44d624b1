' Holds one property change of an audit event for the FN-keyed entity: the property name with its
' old and new values as text, tied to its event by TR_SEQ and EV_SEQ.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvFnHsDetails
Inherits BaseEntity
Implements IEntity, IExtendedAuditEntity

#Region " Properties "

<EntityKey(1)>
Public Property FN As Decimal
Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
''' <summary>
''' Bracketed because Property is a Visual Basic keyword.
''' </summary>
Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY
Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#End Region ' Properties

#Region " To String "

Public Overrides Function ToString() As String
Return RnDConnection.GetStringFunction(Me)
End Function

#End Region ' To String

End Class
