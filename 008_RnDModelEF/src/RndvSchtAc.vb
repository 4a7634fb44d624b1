' Defines entities keyed by SCHT and VERSION that take part in audit history. RndvSchtAc and
' RndvSchtEt implement IAuditable, return themselves as their AuditableEntity, and name RndvSchtHs
' as their history table; RndvSchtEt also names RndvSchtEtHsDetails for per-property change rows.
' Both keep a WHAT value that stops accepting new values once it equals the Default description,
' and both start with history enabled. RndvSchtAc also stores its access right as text and
' converts it to and from the AccessRight enum.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvSchtHs))>
Public Class RndvSchtAc
	Inherits BaseEntity
	Implements IEntity
	Implements Common.History.IAuditable
	Implements Common.Interfaces.IHasAuditableEntity
	Implements Common.Interfaces.IAccessRightEntity

#Region "properties"

	<EntityKey(1)>
	Public Property SCHT As Decimal
	<EntityKey(2)>
	Public Property VERSION As Decimal
	Public Property UP As Decimal Implements Common.Interfaces.IAccessRightEntity.UP
	Public Property US As Decimal Implements Common.Interfaces.IAccessRightEntity.US
	''' <summary>
	''' Backing text for the access right; only this class and derived classes can change it, since
	''' the setter of AR_STR is protected.
	''' </summary>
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
	''' Reads parse AR_STR through EdmFunctions.ConvertAccessRight and writes store the enum's
	''' description text, so a value set here reads back only if ConvertAccessRight accepts that
	''' description.
	''' </summary>
	Public Property AccessRight As Common.Enums.AccessRight Implements Common.Interfaces.IAccessRightEntity.AccessRight
		Get
			Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
		End Get
		Set(value As Common.Enums.AccessRight)
			AR_STR = value.GetDescription
		End Set
	End Property
	Private Property mWHAT As String
	Public Property WHAT As String Implements Common.History.IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' Once mWHAT holds What.Default's description, every later assignment is skipped, so
			' the Default marker sticks for the life of the object; any other current value is
			' simply replaced.
			If Not mWHAT = Common.Enums.What.Default.GetDescription Then
				mWHAT = value
			End If
		End Set
	End Property
	Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
	Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

	''' <summary>
	''' Defaults to True, so each new instance takes part in history until a caller turns it off.
	''' </summary>
	Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
	''' <summary>
	''' Returns the entity itself, so code that works through IHasAuditableEntity reaches these same
	''' WHAT, TR_SEQ and EV_SEQ values.
	''' </summary>
	Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	''' <summary>
	''' FK_RNDV_SC_AC_SCHT_VERS
	''' </summary>
	''' <value>The rndv scht.</value>
	<NavigationProperty(True)>
	Public Overridable Property RndvScht As RndvScht

#End Region 'properties

#Region "constructors"


#End Region 'constructors

#Region "functions"

	''' <summary>
	''' Text form comes from RnDConnection.GetStringFunction, shared by every class in this file.
	''' </summary>
	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region 'functions

End Class 'RndvSchtAc

Public Class RndvSchtAuHsDetails
	Inherits BaseEntity
	Implements IEntity
	Implements Common.History.IExtendedAuditEntity

#Region "properties"

	''' <summary>
	''' Keys are ordered 1 to 4 by EntityKey, so SCHT, VERSION, AU and AUSEQ form the composite key
	''' in that order.
	''' </summary>
	<EntityKey(1)>
	Public Property SCHT As Decimal
	<EntityKey(2)>
	Public Property VERSION As Decimal
	<EntityKey(3)>
	Public Property AU As Decimal
	<EntityKey(4)>
	Public Property AUSEQ As Decimal
	Public Property TR_SEQ As Decimal Implements Common.History.IAuditEntity.TR_SEQ
	Public Property EV_SEQ As Decimal Implements Common.History.IAuditEntity.EV_SEQ
	Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
	Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
	Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region 'properties

#Region "constructors"


#End Region 'constructors

#Region "functions"

	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region 'functions

End Class 'RndvSchtAuHsDetails

<HistoryTable(GetType(RndvSchtHs)), HistoryDetails(GetType(RndvSchtEtHsDetails))>
Public Class RndvSchtEt
	Inherits BaseEntity
	Implements IEntity
	Implements Common.History.IAuditable
	Implements Common.Interfaces.IHasAuditableEntity

#Region "properties"

	<EntityKey(1)>
	Public Property SCHT As Decimal
	<EntityKey(2)>
	Public Property VERSION As Decimal
	<EntityKey(3)>
	Public Property ET As Decimal
	Private Property mWHAT As String
	Public Property WHAT As String Implements Common.History.IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' Same sticky rule as in RndvSchtAc: after WHAT equals the Default description,
			' assignments are ignored.
			If Not mWHAT = Common.Enums.What.Default.GetDescription Then
				mWHAT = value
			End If
		End Set
	End Property
	Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
	Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

	Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
	Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	''' <summary>
	''' FK_RNDV_SC_ET_SCHT_VERS
	''' </summary>
	''' <value>The rndv scht.</value>
	<NavigationProperty(True)>
	Public Overridable Property RndvScht As RndvScht

#End Region 'properties

#Region "constructors"


#End Region 'constructors

#Region "functions"

	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region 'functions

End Class 'RndvSchtEt

Public Class RndvSchtEtHsDetails
	Inherits BaseEntity
	Implements IEntity
	Implements Common.History.IExtendedAuditEntity

#Region "properties"

	<EntityKey(1)>
	Public Property SCHT As Decimal
	''' <summary>
	''' Named SCHT_VERSION, unlike the VERSION key on RndvSchtEt, which names this class as its
	''' history details.
	''' </summary>
	<EntityKey(2)>
	Public Property SCHT_VERSION As Decimal
	<EntityKey(3)>
	Public Property ET As Decimal
	Public Property TR_SEQ As Decimal Implements Common.History.IAuditEntity.TR_SEQ
	Public Property EV_SEQ As Decimal Implements Common.History.IAuditEntity.EV_SEQ
	Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
	Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
	Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region 'properties

#Region "constructors"


#End Region 'constructors

#Region "functions"

	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region 'functions

End Class 'RndvSchtEtHsDetails
