' Maps one access-right row keyed by WT and VERSION, with UP, US, audit fields and a link to its
' RndvWt. The HistoryTable attribute names RndvWtHs as its history type. AccessRight is stored
' only as the string in AR_STR and converted on every read and write.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History
Imports RnD.Common.Interfaces

<HistoryTable(GetType(RndvWtHs))>
Public Class RndvWtAc
	Inherits BaseEntity
	Implements IEntity, IAuditable, IHasAuditableEntity, IAccessRightEntity
#Region " Constructors "
	Public Sub New()
		MyBase.New()
		' History is on for each new instance, and a caller must clear EnableHistory to turn it
		' off.
		EnableHistory = True
	End Sub
#End Region


#Region " History Tables Properties "
	<EntityKey(1)>
	Public Property WT As Decimal
	<EntityKey(2)>
	Public Property VERSION As Decimal

	Public Property UP As Decimal Implements IAccessRightEntity.UP
	Public Property US As Decimal Implements IAccessRightEntity.US

	Private _AR_STR As String
	<Obsolete>
	Public Property AR_STR As String
		Get
			Return _AR_STR
		End Get
		Protected Set(value As String)
			_AR_STR = value
		End Set
	End Property

	''' <summary>
	''' Each get parses AR_STR through EdmFunctions.ConvertAccessRight, and each set stores the
	''' value's description through the protected setter.
	''' </summary>
	Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
		Get
			Return EdmFunctions.ConvertAccessRight(AR_STR)
		End Get
		Set(ByVal value As AccessRight)
			AR_STR = value.GetDescription
		End Set
	End Property

	Private Property mWHAT As String
	Public Property WHAT As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' Once the stored value equals the AllWhat description, later assignments are ignored,
			' so that value sticks.
			If mWHAT <> GetDescription(RnD.Common.Enums.What.AllWhat) Then
				mWHAT = value
			End If
		End Set
	End Property
	Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
	Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
#End Region
#Region " Tables Properties "
	Public Overridable Property RndvWt As RndvWt

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

	''' <summary>
	''' Returns the entity itself, since it carries its own audit fields.
	''' </summary>
	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property
#End Region

End Class
