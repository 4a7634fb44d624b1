' Entity classes whose instances are each identified by a composite key of decimal properties,
' ordered by their EntityKey attributes. Three classes hold audit detail rows, and one holds audit
' history rows, through the shared audit interfaces. One class keeps an access right as text and
' exposes it as an AccessRight value. One ties a record to a document version. Every class sends
' ToString to RnDConnection.GetStringFunction, passing the instance itself.
Option Explicit On
Option Strict On

Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>
''' Keyed by RQ, IC, ICNODE, AU and AUSEQ. The remaining properties fulfil IExtendedAuditEntity, and
''' each row carries a property name with its old and new text.
''' </summary>
Public Class RndvRqIcAuHsDetails
	Inherits BaseEntity
	Implements RnD.Common.IEntity, IExtendedAuditEntity

	''' <summary>
	''' The EntityKey number sets this property's position in the composite key, so renumbering
	''' changes the key order.
	''' </summary>
	<EntityKey(1)> _
	Public Property RQ() As Decimal

	<EntityKey(2)> _
	Public Property IC() As Decimal

	<EntityKey(3)> _
	Public Property ICNODE() As Decimal

	<EntityKey(4)> _
	Public Property AU() As Decimal

	<EntityKey(5)> _
	Public Property AUSEQ() As Decimal

	Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

	Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

	''' <summary>
	''' The brackets escape PROPERTY because it is a reserved word in Visual Basic.
	''' </summary>
	Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY

	Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

	Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#Region "Overrides"

	''' <summary>
	''' The text form is not built here. It comes from RnDConnection.GetStringFunction, which
	''' receives this instance.
	''' </summary>
	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region
End Class

''' <summary>
''' History row keyed by RQ, IC and ICNODE only. Who, what, when and why are exposed through
''' IStandardAuditEntity.
''' </summary>
Public Class RndvRqIcHs
	Inherits BaseEntity
	Implements RnD.Common.IEntity, IStandardAuditEntity

	<EntityKey(1)> _
	Public Property RQ() As Decimal

	<EntityKey(2)> _
	Public Property IC() As Decimal

	<EntityKey(3)> _
	Public Property ICNODE() As Decimal

	Public Property WHO() As Decimal Implements IStandardAuditEntity.WHO

	Public Property WHO_DESCRIPTION() As String Implements IStandardAuditEntity.WHO_DESCRIPTION

	Public Property WHAT() As String Implements IStandardAuditEntity.WHAT

	Public Property WHAT_DESCRIPTION() As String Implements IStandardAuditEntity.WHAT_DESCRIPTION

	''' <summary>
	''' DateTimeOffset keeps the UTC offset along with the logged time.
	''' </summary>
	Public Property LOGDATE() As DateTimeOffset Implements IStandardAuditEntity.LOGDATE

	Public Property WHY() As String Implements IStandardAuditEntity.WHY

	Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ

	Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ

	Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS

	''' <summary>
	''' Unlike the other numeric fields, LANG_ID is nullable, so a row may carry no language.
	''' </summary>
	Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID


#Region "Overrides"

	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region
End Class

''' <summary>
''' Same audit detail fields as RndvRqIcAuHsDetails, but the key has only three parts, with no AU or
''' AUSEQ.
''' </summary>
Public Class RndvRqIcHsDetails
	Inherits BaseEntity
	Implements RnD.Common.IEntity, IExtendedAuditEntity

	<EntityKey(1)> _
	Public Property RQ() As Decimal

	<EntityKey(2)> _
	Public Property IC() As Decimal

	<EntityKey(3)> _
	Public Property ICNODE() As Decimal

	Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

	Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

	Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY

	Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

	Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#Region "Overrides"

	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region
End Class

''' <summary>
''' Access right row keyed by RQ, IC, ICNODE, II and IINODE. Its right is stored as text in AR_STR
''' and read through AccessRight.
''' </summary>
Public Class RndvRqIiAc
	Inherits BaseEntity
	Implements RnD.Common.IEntity, RnD.Common.Interfaces.IAccessRightEntity
	<EntityKey(1)> _
	Public Property RQ() As Decimal

	<EntityKey(2)> _
	Public Property IC() As Decimal

	<EntityKey(3)> _
	Public Property ICNODE() As Decimal

	<EntityKey(4)> _
	Public Property II() As Decimal

	<EntityKey(5)> _
	Public Property IINODE() As Decimal

	Public Property UP() As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.UP

	Public Property US() As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.US

	''' <summary>
	''' The setter is Protected, so outside code changes this text only through the AccessRight
	''' property.
	''' </summary>
	<Obsolete()>
	Public Property AR_STR As String
		Protected Set(value As String)
			_AR_STR = value
		End Set
		Get
			Return _AR_STR
		End Get
	End Property

	''' <summary>
	''' Backing field that both AR_STR and AccessRight read and write.
	''' </summary>
	Private _AR_STR As String

	''' <summary>
	''' No enum value is kept on the object. The setter stores value.GetDescription in AR_STR, and
	''' the getter converts AR_STR back with EdmFunctions.ConvertAccessRight on every read, so
	''' AccessRight reflects whatever text AR_STR currently holds.
	''' </summary>
	Public Property AccessRight As AccessRight Implements RnD.Common.Interfaces.IAccessRightEntity.AccessRight
		Set(value As AccessRight)
			Me.AR_STR = value.GetDescription
		End Set
		Get
			Return RnD.Model.EF.Enums.EdmFunctions.ConvertAccessRight(Me.AR_STR)
		End Get
	End Property


	#Region "Virtual Properties"
	''' <summary>
	''' Navigation to the RndvRqIi record. It is Overridable, so a derived type may supply it.
	''' </summary>
	Public Overridable Property RndvRqIi As RnD.Model.EF.RndvRqIi

	#End Region

	#Region "Overrides"

	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region
End Class

''' <summary>
''' Links the five-part RQ, IC, ICNODE, II, IINODE key to one document identified by DC together
''' with DC_VERSION.
''' </summary>
Public Class RndvRqIiDc
	Inherits BaseEntity
	Implements RnD.Common.IEntity, RnD.Common.Interfaces.IDocumentEntity
	<EntityKey(1)> _
	Public Property RQ() As Decimal

	<EntityKey(2)> _
	Public Property IC() As Decimal

	<EntityKey(3)> _
	Public Property ICNODE() As Decimal

	<EntityKey(4)> _
	Public Property II() As Decimal

	<EntityKey(5)> _
	Public Property IINODE() As Decimal

	Public Property DC() As Decimal Implements RnD.Common.Interfaces.IDocumentEntity.DC

	Public Property DC_VERSION() As Decimal Implements RnD.Common.Interfaces.IDocumentEntity.DC_VERSION


	#Region "Virtual Properties"
	''' <summary>
	''' Navigation to the linked RndvDc document. It sits alongside the RndvRqIi link below.
	''' </summary>
	Public Overridable Property RndvDc As RnD.Model.EF.RndvDc

	Public Overridable Property RndvRqIi As RnD.Model.EF.RndvRqIi

	#End Region

	#Region "Overrides"

	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region
End Class

''' <summary>
''' Audit detail row with the same five-part key as RndvRqIiAc and RndvRqIiDc, carrying property
''' name, old value and new value.
''' </summary>
Public Class RndvRqIiHsDetails
	Inherits BaseEntity
	Implements RnD.Common.IEntity, IExtendedAuditEntity

	<EntityKey(1)> _
	Public Property RQ() As Decimal

	<EntityKey(2)> _
	Public Property IC() As Decimal

	<EntityKey(3)> _
	Public Property ICNODE() As Decimal

	<EntityKey(4)> _
	Public Property II() As Decimal

	<EntityKey(5)> _
	Public Property IINODE() As Decimal

	Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

	Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

	Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY

	Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

	Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#Region "Overrides"

	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region
End Class
