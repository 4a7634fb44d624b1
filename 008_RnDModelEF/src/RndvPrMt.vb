' Declares four data entities that inherit BaseEntity, each identified by a composite key built
' from EntityKey ordinals. Enum-like columns are kept as raw text in protected-set properties,
' while typed wrapper properties convert that text on every read through EdmFunctions and write
' back the enum's description, so both views share one backing field. The two auditable classes
' carry audit metadata (WHAT, transaction and event sequence numbers, EnableHistory) and return
' themselves as their own AuditableEntity. The two details classes hold one changed property per
' row, with its old and new values as strings.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.AssignmentFrequency

''' <summary>
''' History rows for this entity go to RndvPrHs, and per-property change records go to
''' RndvPrMtHsDetails, which is declared below with the same PR, VERSION, MT and SEQ key parts.
''' </summary>
<HistoryTable(GetType(RndvPrHs))>
<HistoryDetails(GetType(RndvPrMtHsDetails))>
Public Class RndvPrMt
	Inherits BaseEntity
	Implements IEntity, IAuditable, IHasAuditableEntity, IHasAssignmentFrequency, IEntityWithAttributes, IConfigurationalAssociationEntityWithVersioning

	''' <summary>
	''' The EntityKey ordinals set the order of the composite key; MT_VERSION, NR_MEASUR and the
	''' columns after them carry no key attribute.
	''' </summary>
	<EntityKey(1)>
	Property PR As Decimal
	<EntityKey(2)>
	Property VERSION As Decimal Implements IConfigurationalAssociationEntityWithVersioning.VERSION
	<EntityKey(3)>
	Property MT As Decimal
	Property MT_VERSION As Decimal?
	<EntityKey(5)>
	Property SEQ As Decimal
	Property NR_MEASUR As Decimal
	Property UNIT As String
	Property FORMAT As String

#Region "FREQ"
#Region "IGNORE_OTHER"
	''' <summary>
	''' Holds the raw stored text for IGNORE_OTHER; because the setter of the property below is
	''' protected, IGNORE_OTHER is the only public way to change it.
	''' </summary>
	Private _IGNORE_OTHER_STR As String

	<Obsolete>
	Property IGNORE_OTHER_STR As String
		Get
			Return _IGNORE_OTHER_STR
		End Get
		Protected Set
			_IGNORE_OTHER_STR = Value
		End Set
	End Property

	''' <summary>
	''' Reads parse the stored text with ConvertNullableBool on each access, and writes store
	''' Value.GetDescription(), so a value that is written is read back as the same enum member.
	''' </summary>
	Property IGNORE_OTHER As NullableBool
		Get
			Return Enums.EdmFunctions.ConvertNullableBool(IGNORE_OTHER_STR)
		End Get
		Set
			IGNORE_OTHER_STR = Value.GetDescription()
		End Set
	End Property
#End Region

	Property ACCURACY As Double?
#Region "FREQ_TP"
	Private _FREQ_TP_STR As String

	<Obsolete>
	Property FREQ_TP_STR As String
		Get
			Return _FREQ_TP_STR
		End Get
		Protected Set
			_FREQ_TP_STR = Value
		End Set
	End Property

	''' <summary>
	''' Typed view of FREQ_TP_STR for IHasAssignmentFrequency; a value set here is saved as its
	''' description text and parsed back by ConvertFrequencyType.
	''' </summary>
	Property FREQ_TP As FrequencyType Implements IHasAssignmentFrequency.FREQ_TP
		Get
			Return Enums.EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
		End Get
		Set
			FREQ_TP_STR = Value.GetDescription()
		End Set
	End Property
#End Region
	Property FREQ_VAL As Decimal Implements IHasAssignmentFrequency.FREQ_VAL
	Property FREQ_UNIT As String Implements IHasAssignmentFrequency.FREQ_UNIT

#Region "INVERT_FREQ"
	Private _INVERT_FREQ_STR As String

	<Obsolete>
	Property INVERT_FREQ_STR As String
		Get
			Return _INVERT_FREQ_STR
		End Get
		Protected Set
			_INVERT_FREQ_STR = Value
		End Set
	End Property

	''' <summary>
	''' Uses the same text-backed NullableBool pattern as IGNORE_OTHER, here exposed through
	''' IHasAssignmentFrequency.
	''' </summary>
	Property INVERT_FREQ As NullableBool Implements IHasAssignmentFrequency.INVERT_FREQ
		Get
			Return Enums.EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
		End Get
		Set
			INVERT_FREQ_STR = Value.GetDescription()
		End Set
	End Property
#End Region

	Property ST_BASED_FREQ As String

	' LAST FIELDS
	Property LAST_SCHED As DateTimeOffset? Implements IHasAssignmentFrequency.LAST_SCHED
	Property LAST_CNT As Decimal Implements IHasAssignmentFrequency.LAST_CNT
	Property LAST_VAL As String Implements IHasAssignmentFrequency.LAST_VAL
#End Region
#Region "INHERIT_AU"
	Private _INHERIT_AU_STR As String

	<Obsolete>
	Property INHERIT_AU_STR As String
		Get
			Return _INHERIT_AU_STR
		End Get
		Protected Set
			_INHERIT_AU_STR = Value
		End Set
	End Property

	''' <summary>
	''' Uses ThreeState rather than NullableBool, converted by ConvertThreeState, and backs
	''' IEntityWithAttributes.INHERIT_AU.
	''' </summary>
	Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
		Get
			Return Enums.EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
		End Get
		Set
			INHERIT_AU_STR = Value.GetDescription()
		End Set
	End Property
#End Region
#Region "ALLOW_ADD"
	Private _ALLOW_ADD_STR As String

	<Obsolete>
	Property ALLOW_ADD_STR As String
		Get
			Return _ALLOW_ADD_STR
		End Get
		Protected Set
			_ALLOW_ADD_STR = Value
		End Set
	End Property

	Property ALLOW_ADD As NullableBool
		Get
			Return Enums.EdmFunctions.ConvertNullableBool(ALLOW_ADD_STR)
		End Get
		Set
			ALLOW_ADD_STR = Value.GetDescription()
		End Set
	End Property
#End Region
	Property POSITION As Decimal

	''' <summary>
	''' Backing store for WHAT; it is private so the guarded setter below is the only way to change
	''' it.
	''' </summary>
	Private Property mWHAT As String

	Property WHAT As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set
			' Once WHAT holds the ObjectCreated description, later assignments are ignored, so
			' setting ObjectCreated and then any other value leaves ObjectCreated in place.
			If mWHAT <> RnD.Common.Enums.What.ObjectCreated.GetDescription() Then
				mWHAT = Value
			End If
		End Set
	End Property

	Overridable Property RndvMt As RndvMt
	Overridable Property RndvPr As RndvPr
	Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
	Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
	Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
	''' <summary>
	''' Set to True on each new instance.
	''' </summary>
	Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

	''' <summary>
	''' The entity returns itself, so callers that go through IHasAuditableEntity update these same
	''' WHAT and sequence fields.
	''' </summary>
	ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	''' <summary>
	''' The text form comes from RnDConnection.GetStringFunction, as it does in every class here.
	''' </summary>
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class

''' <summary>
''' Keyed by PR, VERSION, MT and SEQ plus AU and AUSEQ; each row records one PROPERTY with its
''' OLD_VALUE and NEW_VALUE.
''' </summary>
Public Class RndvPrMtAuHsDetails
	Inherits BaseEntity
	Implements RnD.Common.IEntity, RnD.Common.History.IExtendedAuditEntity

	<EntityKey(1)>
	Property PR As Decimal
	<EntityKey(2)>
	Property VERSION As Decimal
	<EntityKey(3)>
	Property MT As Decimal
	<EntityKey(4)>
	Property SEQ As Decimal
	<EntityKey(5)>
	Property AU As Decimal
	<EntityKey(6)>
	Property AUSEQ As Decimal

	''' <summary>
	''' These map to IAuditEntity, which IExtendedAuditEntity must extend for these Implements
	''' clauses to compile.
	''' </summary>
	Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
	Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
	''' <summary>
	''' The name is bracketed because Property is a Visual Basic keyword.
	''' </summary>
	Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
	Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
	Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

End Class

''' <summary>
''' This is the details type named by RndvPrMt's HistoryDetails attribute, sharing its first four
''' key parts.
''' </summary>
Public Class RndvPrMtHsDetails
	Inherits BaseEntity
	Implements IEntity, Common.History.IExtendedAuditEntity
	<EntityKey(1)>
	Property PR As Decimal
	<EntityKey(2)>
	Property VERSION As Decimal
	<EntityKey(3)>
	Property MT As Decimal
	<EntityKey(4)>
	Property SEQ As Decimal

	Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
	Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
	Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
	Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
	Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class

''' <summary>
''' History for this entity goes to RndvPtHs; unlike RndvPrMt, it declares no HistoryDetails type.
''' </summary>
<HistoryTable(GetType(RndvPtHs))>
Public Class RndvPtAc
	Inherits BaseEntity
	Implements IEntity, IAuditable, IHasAuditableEntity, IAccessRightEntity

	<EntityKey(1)>
	Property PT As Decimal
	<EntityKey(2)>
	Property VERSION As Decimal
	Property UP As Decimal Implements IAccessRightEntity.UP
	Property US As Decimal Implements IAccessRightEntity.US

	Private _AR_STR As String

	<Obsolete>
	Property AR_STR As String
		Get
			Return _AR_STR
		End Get
		Protected Set
			_AR_STR = Value
		End Set
	End Property

	''' <summary>
	''' AccessRight is a key part even though its value is stored in AR_STR as description text, so
	''' the key depends on ConvertAccessRight parsing that text back.
	''' </summary>
	<EntityKey(6)>
	Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
		Get
			Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
		End Get
		Set
			AR_STR = Value.GetDescription()
		End Set
	End Property

	Private Property mWHAT As String

	Property WHAT As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set
			' This is the same ObjectCreated guard as in RndvPrMt.WHAT.
			If mWHAT <> RnD.Common.Enums.What.ObjectCreated.GetDescription() Then
				mWHAT = Value
			End If
		End Set
	End Property

	Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
	Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
	Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
	Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

	ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class
