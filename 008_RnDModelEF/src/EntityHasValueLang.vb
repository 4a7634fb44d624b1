' Defines per-language text rows, each tied to one parent entity. Each row's composite key is the
' parent's key columns plus LANG_ID, ordered by the EntityKey ordinals. LanguageId is a second
' name for LANG_ID, and ParentEntity exposes the navigation property as IAuditable, so code
' written against the language interfaces can reach both without knowing the concrete class.
' Classes marked with HistoryTable and HistoryDetails are auditable themselves and return Me as
' AuditableEntity. RndvCompAuLang and RndvEtAuLang instead hand auditing to their parent.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' These attributes name the history and history-details types that receive audit records for
''' changes to this row.
''' </summary>
<HistoryTable(GetType(RndvEnIiCompHs))>
<HistoryDetails(GetType(RndvEnIiCompAuHsDetails))>
Public Class RndvEnIiCompAuLang
	Inherits BaseEntity
	Implements ILanguageEntityHasValue, IHasAuditableEntity, IAuditable


#Region "Implementation of ILanguageEntity"

	''' <summary>
	''' Reads and writes the LANG_ID key column directly, so changing LanguageId also changes the
	''' row's key.
	''' </summary>
	Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
		Get
			Return LANG_ID
		End Get
		Set(ByVal value As Decimal)
			LANG_ID = value
		End Set
	End Property

#End Region


	#Region "Implementation of IHasAuditableEntity"

	''' <summary>
	''' Returns the navigation property as is, so it stays Nothing until RndvEnIiCompAu is assigned
	''' or loaded.
	''' </summary>
	Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
		Get
			Return RndvEnIiCompAu
		End Get
	End Property

	#End Region

	''' <summary>
	''' Private, so the translated text is reachable only as VALUE or through the
	''' ILanguageEntityHasValue interface, and both routes share one stored value.
	''' </summary>
	Private Property LanguageValue As String Implements ILanguageEntityHasValue.Value
		Get
			Return VALUE
		End Get
		Set(ByVal newValue As String)
			VALUE = newValue
		End Set
	End Property

	''' <summary>
	''' The EntityKey ordinals set the composite key order: UNIQUE_ID, AU, AUSEQ, then LANG_ID.
	''' </summary>
	<EntityKey(1)>
	Public Overloads Property UNIQUE_ID() As Decimal

	<EntityKey(2)>
	Public Overloads Property AU() As Decimal

	<EntityKey(3)>
	Public Overloads Property AUSEQ() As Decimal

	<EntityKey(4)>
	Public Overloads Property LANG_ID() As Decimal

	Public Overloads Property VALUE() As String

	''' <summary>
	''' Backing store for WHAT, kept separate so the setter can refuse overwrites.
	''' </summary>
	Private Property mWHAT() As String


	Public Overloads Property WHAT() As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(ByVal value As String)
			' Once mWHAT holds the AUDIT_VALUE_INIT description, later assignments are ignored.
			' For example, setting "X", then the init description, then "Y" leaves the init
			' description in place.
			If mWHAT <> Common.Enums.What.AUDIT_VALUE_INIT.GetDescription() Then

				mWHAT = value
			End If
		End Set
	End Property


	Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
	''' <summary>
	''' History is recorded by default; setting this to False turns it off for this instance.
	''' </summary>
	Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

	''' <summary>
	''' This row carries its own WHAT, TR_SEQ and EV_SEQ, so it is its own auditable entity.
	''' </summary>
	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	''' <summary>
	''' Overridable so a derived type can supply the navigation property.
	''' </summary>
	Public Overridable Property RndvEnIiCompAu As RndvEnIiCompAu

	Public Overrides Function ToString() As String
		' Formatting is delegated to RnDConnection.GetStringFunction, so all classes here share
		' one text form.
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class


''' <summary>
''' Has no history attributes and does not implement IAuditable, so it keeps no audit fields of its
''' own.
''' </summary>
Public Class RndvCompAuLang
	Inherits BaseEntity
	Implements ILanguageEntityHasValue, IHasAuditableEntity


#Region "Implementation of ILanguageEntity"

	Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
		Get
			Return LANG_ID
		End Get
		Set(ByVal value As Decimal)
			LANG_ID = value
		End Set
	End Property


	Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
		Get
			Return RndvCompAu
		End Get
	End Property

	Private Property LanguageValue As String Implements ILanguageEntityHasValue.Value
		Get
			Return VALUE
		End Get
		Set(ByVal newValue As String)
			VALUE = newValue
		End Set
	End Property

	''' <summary>
	''' Returns the parent, so audit information for this translation is stored on the RndvCompAu it
	''' belongs to.
	''' </summary>
	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return ParentEntity
		End Get
	End Property

#End Region



	''' <summary>
	''' The key is the parent's CP, VERSION, AU and AUSEQ, followed by LANG_ID as the fifth part.
	''' </summary>
	<EntityKey(1)>
	Public Overloads Property CP() As Decimal

	<EntityKey(2)>
	Public Overloads Property VERSION() As Decimal

	<EntityKey(3)>
	Public Overloads Property AU() As Decimal

	<EntityKey(4)>
	Public Overloads Property AUSEQ() As Decimal

	<EntityKey(5)>
	Public Overloads Property LANG_ID() As Decimal

	Public Overloads Property VALUE() As String

	Public Overridable Property RndvCompAu As RndvCompAu

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

End Class


''' <summary>
''' Stores a short and a long description per language rather than a single value, so it implements
''' ILanguageEntity and not ILanguageEntityHasValue.
''' </summary>
<HistoryTable(GetType(RndvCmHs))>
<HistoryDetails(GetType(RndvCmHsDetails))>
Public Class RndvCmLang
	Inherits BaseEntity
	Implements ILanguageEntity, IAuditable, IHasAuditableEntity

#Region "Implementation of ILanguageEntity"

	Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
		Get
			Return LANG_ID
		End Get
		Set(ByVal value As Decimal)
			LANG_ID = value
		End Set
	End Property

#End Region

	#Region "Implementation of IHasAuditableEntity"

	Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
		Get
			Return RndvCm
		End Get
	End Property

	#End Region


	'Primary Key

	<EntityKey(1)>
	Public Overloads Property CM() As Decimal

	''' <summary>
	''' LANG_ID is the second key part after CM, which gives one row per language for each CM.
	''' </summary>
	<EntityKey(2)>
	Public Overloads Property LANG_ID() As Decimal

	'Other Properties
	Public Property SHORT_DESC As String
	Public Property DESCRIPTION As String

	Private Property mWHAT() As String


	Public Overloads Property WHAT() As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(ByVal value As String)
			' Uses the same one-way lock as the other auditable classes: after the init
			' description is stored, WHAT stays fixed.
			If mWHAT <> Common.Enums.What.AUDIT_VALUE_INIT.GetDescription() Then

				mWHAT = value
			End If
		End Set
	End Property

	Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
	''' <summary>
	''' Defaults to True, the same as in the other auditable language classes.
	''' </summary>
	Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	Public Overridable Property RndvCm As RndvCm

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class


''' <summary>
''' Implements only ILanguageEntity, so it has no audit fields and no history attributes.
''' </summary>
Public Class RndvWdgLang
	Inherits BaseEntity
	Implements ILanguageEntity


#Region "Implementation of ILanguageEntity"

	Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
		Get
			Return LANG_ID
		End Get
		Set(ByVal value As Decimal)
			LANG_ID = value
		End Set
	End Property
#End Region

	Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
		Get
			' TryCast returns Nothing when RndvWdg is not IAuditable, so callers get Nothing in
			' that case rather than an exception.
			Return TryCast(RndvWdg, IAuditable)
		End Get
	End Property

	<EntityKey(1)>
	Public Overloads Property WDG() As Decimal

	<EntityKey(2)>
	Public Overloads Property LANG_ID() As Decimal

	Public Overloads Property TITLE() As String
	Public Overloads Property DESCRIPTION() As String

	Public Overridable Property RndvWdg As RndvWdg

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class


''' <summary>
''' Auditable language row for RndvScht, with history attributes, WHAT locking and self-auditing
''' like RndvCmLang.
''' </summary>
<HistoryTable(GetType(RndvSchtHs))>
<HistoryDetails(GetType(RndvSchtHsDetails))>
Public Class RndvSchtLang
	Inherits BaseEntity
	Implements ILanguageEntity, IAuditable, IHasAuditableEntity

#Region "Implementation of ILanguageEntity"

	Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
		Get
			Return LANG_ID
		End Get
		Set(ByVal value As Decimal)
			LANG_ID = value
		End Set
	End Property
#End Region


	#Region "Implementation of IHasAuditableEntity"

	Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
		Get
			Return RndvScht
		End Get
	End Property

	#End Region


	' Primary Key
	<EntityKey(1)>
	Public Overloads Property SCHT() As Decimal

	<EntityKey(2)>
	Public Overloads Property VERSION() As Decimal

	''' <summary>
	''' LANG_ID follows SCHT and VERSION, so each version holds its own set of translations.
	''' </summary>
	<EntityKey(3)>
	Public Overloads Property LANG_ID() As Decimal

	' Other Properties
	Public Overloads Property SHORT_DESC() As String
	Public Overloads Property DESCRIPTION() As String

	Private Property mWHAT() As String


	Public Overloads Property WHAT() As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(ByVal value As String)
			' Same rule as in the other auditable classes: stores the value only while mWHAT is
			' not yet the init description.
			If mWHAT <> Common.Enums.What.AUDIT_VALUE_INIT.GetDescription() Then

				mWHAT = value
			End If
		End Set
	End Property

	Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
	Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	Public Overridable Property RndvScht As RndvScht

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class


''' <summary>
''' Carries SHORT_DESC and DESCRIPTION per language but has no audit or history support.
''' </summary>
Public Class RndvEtLang
	Inherits BaseEntity
	Implements ILanguageEntity


#Region "Implementation of ILanguageEntity"

	Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
		Get
			Return LANG_ID
		End Get
		Set(ByVal value As Decimal)
			LANG_ID = value
		End Set
	End Property
#End Region

	''' <summary>
	''' Returns RndvEt directly, which is Nothing until the navigation property is set or loaded.
	''' </summary>
	Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
		Get
			Return RndvEt
		End Get
	End Property

	<EntityKey(1)>
	Public Overloads Property ET() As Decimal

	<EntityKey(2)>
	Public Overloads Property VERSION() As Decimal

	<EntityKey(3)>
	Public Overloads Property LANG_ID() As Decimal
	Public Overloads Property SHORT_DESC() As String
	Public Overloads Property DESCRIPTION() As String

	Public Overridable Property RndvEt As RndvEt

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class

''' <summary>
''' Single-value translation for RndvEtAu; auditing is handed to the parent, as in RndvCompAuLang.
''' </summary>
Public Class RndvEtAuLang
	Inherits BaseEntity
	Implements ILanguageEntityHasValue, IHasAuditableEntity


#Region "Implementation of ILanguageEntity"

	Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
		Get
			Return LANG_ID
		End Get
		Set(ByVal value As Decimal)
			LANG_ID = value
		End Set
	End Property
#End Region

	Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
		Get
			Return RndvEtAu
		End Get
	End Property

	''' <summary>
	''' Private interface implementation, so VALUE is the only public way to reach the same text.
	''' </summary>
	Private Property LanguageValue As String Implements ILanguageEntityHasValue.Value
		Get
			Return VALUE
		End Get
		Set(ByVal newValue As String)
			VALUE = newValue
		End Set
	End Property

	''' <summary>
	''' Goes through ParentEntity, so it yields Nothing whenever RndvEtAu is not loaded.
	''' </summary>
	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return ParentEntity
		End Get
	End Property


	''' <summary>
	''' Key order is ET, VERSION, AU, AUSEQ, then LANG_ID, which matches the parent's key with the
	''' language appended.
	''' </summary>
	<EntityKey(1)>
	Public Overloads Property ET() As Decimal

	<EntityKey(2)>
	Public Overloads Property VERSION() As Decimal
	<EntityKey(3)>
	Public Overloads Property AU() As Decimal

	<EntityKey(4)>
	Public Overloads Property AUSEQ() As Decimal

	<EntityKey(5)>
	Public Overloads Property LANG_ID() As Decimal

	Public Overloads Property VALUE() As String

	Public Overridable Property RndvEtAu As RndvEtAu

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

End Class
