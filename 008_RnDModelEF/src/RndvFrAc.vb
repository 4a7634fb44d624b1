' Holds one access-right row under a three-part key, together with the audit fields for
' IAuditable. HistoryTable points auditing at RndvFrHs, and AuditableEntity returns the entity
' itself.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvFrHs))>
Public Class RndvFrAc
Inherits BaseEntity
Implements IEntity, IAuditable, IHasAuditableEntity, IAccessRightEntity

#Region " Properties "

<EntityKey(1)>
Public Property FR As Decimal
<EntityKey(2)>
Public Property FR_VERSION As Decimal
<EntityKey(3)>
Public Property CONTEXT As Decimal
Public Property UP As Decimal Implements IAccessRightEntity.UP
Public Property US As Decimal Implements IAccessRightEntity.US

Private _AR_STR As String

''' <summary>
''' Despite being marked Obsolete, this holds the stored value behind AccessRight, and only this
''' class or its subclasses can set it.
''' </summary>
<Obsolete()>
Public Property AR_STR As String
Get
Return Me._AR_STR
End Get
Protected Set(value As String)
Me._AR_STR = value
End Set
End Property

''' <summary>
''' Reads by converting AR_STR through EdmFunctions.ConvertAccessRight and writes the enum's
''' description text, so both must use the same spellings.
''' </summary>
Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
Get
Return EdmFunctions.ConvertAccessRight(Me.AR_STR)
End Get
Set(ByVal value As AccessRight)
Me.AR_STR = value.GetDescription
End Set
End Property

Private Property mWHAT As String
Public Property WHAT As String Implements IAuditable.WHAT
Get
Return Me.mWHAT
End Get
Set(value As String)
' Once WHAT equals the Deleted description, later assignments are ignored, so a deleted row cannot
' be marked as changed again.
If Not Me.mWHAT = Global.RnD.Common.Enums.What.Deleted.GetDescription Then
Me.mWHAT = value
End If
End Set
End Property

Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

''' <summary>
''' Defaults to True, so history is kept unless a caller turns it off.
''' </summary>
Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
Get
Return Me
End Get
End Property

#Region " Project X related "

Public Overridable Property RndvFr As RndvFr

#End Region ' Project X related

#End Region ' Properties

#Region " To String "

Public Overrides Function ToString() As String
Return RnDConnection.GetStringFunction(Me)
End Function

#End Region ' To String

End Class
