' Defines an attribute-value entity tied to an RndvSch record through SCH. Its RndvAu navigation
' property supplies the format, the configurational entity and the parent language entity. VALUE
' follows a main/computed scheme: without a language delegate it uses VALUE_MAIN; with one, writes
' go to the delegate and reads come from VALUE_COMPUTED_TEMP. A cached mapping links language
' rows' VALUE to the RndvAu language rows' DEFAULT_VALUE. SCH and ROOT_PARENT_ID share one backing
' field, and audit state works as on RndvSch.
Imports RnD.Common
Imports RnD.Common.Enums

<RnD.Model.EF.Attributes.HistoryTable(GetType(RndvSchHs))>
<RnD.Model.EF.Attributes.HistoryDetails(GetType(RndvSchAuHsDetails))>
Public Class RndvSchAu
	Inherits BaseEntity : Implements Common.Interfaces.IEventRules, Common.Interfaces.IFilterableEntity, Common.Interfaces.IHasLocalizableValue, Common.Interfaces.IAttributeEntity, Common.Interfaces.IHasOverridableLanguageEntity, Common.Interfaces.IHasParentLanguageEntity, RnD.Common.IEntity, RnD.Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity
	Implements IHasAttributeEntity(Of RndvAu)

	''' <summary>
	''' Backing field shared by the public AddLanguageInstanceDelegate and the interface member
	''' UpdateLanguageInstanceDelegate.
	''' </summary>
	Private _AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance

	Public Sub New()
		VALUE_COMPUTED_TEMP = VALUE_COMPUTED
		Me.EnableHistory = True
		RndvSchAuLang = New HashSet(Of RndvSchAuLang)
	End Sub

	''' <summary>
	''' Returns the RndvAu navigation property, which is Nothing while it is not loaded.
	''' </summary>
	Private ReadOnly Property ConfigurationalEntity As RnD.Common.Interfaces.IParentOfFilterableEntity Implements RnD.Common.Interfaces.IFilterableEntity.ConfigurationalEntity
		Get
			Return Me.RndvAu
		End Get
	End Property

	#Region "Common.Interfaces.IHasParentLanguageEntity Implementation"
	Private ReadOnly Property ParentView As RnD.Common.Interfaces.IHasLanguageEntity Implements RnD.Common.Interfaces.IHasParentLanguageEntity.ParentView
		Get
			Return RndvAu
		End Get
	End Property
	#End Region

	#Region "Common.Interfaces.IHasOverridableLanguageEntity Implementation"
	Friend ReadOnly Property LocalizablePropertyNameMapping As System.Collections.Generic.Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) Implements Common.Interfaces.IHasOverridableLanguageEntity.LocalizablePropertyNameMapping
		Get
			' Cached per runtime type name. The argument dictionary is built on every call before
			' the lookup. It pairs RndvSchAuLang.VALUE with RndvAuLang.DEFAULT_VALUE.
			Return Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) From {
				{GetType(RndvSchAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
			}
			)
		End Get
	End Property

	''' <summary>
	''' Working copy returned by VALUE in delegate mode. Both the VALUE setter and the
	''' VALUE_COMPUTED setter write it.
	''' </summary>
	Private Property VALUE_COMPUTED_TEMP As String

	Friend Property OverridableParentView As Common.Interfaces.IHasLanguageEntity Implements Common.Interfaces.IHasOverridableLanguageEntity.OverridableParentView

	#End Region

	Property VALUE As String Implements Common.Interfaces.IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE  'MAIN VALUE
		Get
			If DirectCast(Me, RnD.Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
				' Reads the working copy, not VALUE_COMPUTED, so a new assignment is visible
				' without changing the VALUE_COMPUTED column.
				Return VALUE_COMPUTED_TEMP
			Else
				Return VALUE_MAIN
			End If
		End Get
		Set(value As String)
			' Whitespace-only input is stored as Nothing, e.g. " " becomes Nothing.
			If String.IsNullOrWhiteSpace(value) Then value = Nothing
			If DirectCast(Me, RnD.Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
				' Single throws unless exactly one localizable property named VALUE is registered
				' under "RndvSchAu".
				DirectCast(Me, RnD.Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(RnD.Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvSchAu").Single(Function(x) x.Name = "VALUE"), value, Me)
			Else
				VALUE_MAIN = value
			End If
			' Example: if VALUE_COMPUTED was "A" and VALUE is set to "B" with a delegate attached,
			' VALUE then returns "B" while VALUE_COMPUTED still reads "A".
			VALUE_COMPUTED_TEMP = value
		End Set
	End Property


	#Region "IEntityWithFormat Implementation"
	Private ReadOnly Property Format As String Implements RnD.Common.Interfaces.IEntityWithFormat.Format
		Get
			' Yields an empty string, not Nothing, when RndvAu is not loaded.
			If RndvAu IsNot Nothing Then Return RndvAu.FORMAT
			Return String.Empty
		End Get
	End Property

	#End Region

	#Region "Common.Interfaces.IHasLanguageEntity Implementation"
	''' <summary>
	''' Public name of the language delegate, set by callers that create a new attribute value.
	''' </summary>
	<RnD.Model.EF.Attributes.IgnoreSerialization()>
	Public Property AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance
		Get
			' Because this shares a backing field with UpdateLanguageInstanceDelegate, setting it
			' switches VALUE into delegate mode.
			Return _AddLanguageInstanceDelegate
		End Get
		Set(value As Common.Interfaces.AddLanguageInstance)
			_AddLanguageInstanceDelegate = value
		End Set
	End Property

	<RnD.Model.EF.Attributes.IgnoreSerialization()>
	Private Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
		Get
			Return _AddLanguageInstanceDelegate
		End Get
		Set(value As Common.Interfaces.AddLanguageInstance)
			_AddLanguageInstanceDelegate = value
		End Set
	End Property

	Friend ReadOnly Property LanguageView As System.Collections.Generic.ICollection(Of Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.LanguageView
		Get
			' ToList returns a new list on each read, so changes to the result are not written
			' back to RndvSchAuLang.
			Return RndvSchAuLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList
		End Get
	End Property

	Friend Sub AttachLanguageEntity(aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
		' A Nothing argument is ignored. Any object that is not an RndvSchAuLang makes DirectCast
		' throw InvalidCastException.
		If aLangEntity Is Nothing Then Exit Sub
		RndvSchAuLang.Add(DirectCast(aLangEntity, RndvSchAuLang))
	End Sub
	#End Region

	''' <summary>
	''' One field backs both SCH and ROOT_PARENT_ID. Setting ROOT_PARENT_ID to 7 makes SCH read 7,
	''' and the reverse.
	''' </summary>
	Private _SCH As Decimal
	Public Property SCH As Decimal
	    Get
	        Return _SCH
	    End Get
	    Set(value As Decimal)
	        _SCH = value
	    End Set
	End Property
	<RnD.Model.EF.Attributes.EntityKey(1)>
	Public Property ROOT_PARENT_ID As Decimal Implements Common.Interfaces.IAttributeEntity.ROOT_PARENT_ID
		Get
			Return _SCH
		End Get
		Set(value As Decimal)
			_SCH = value
		End Set
	End Property

	Public Property AU As Decimal Implements IAttributeEntityBase.AU
	Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
	Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

	Private _VALUE_COMPUTED As String
	<Obsolete>
	Public Property VALUE_COMPUTED As String
		Get
			Return _VALUE_COMPUTED
		End Get
		Protected Set(value As String)
			_VALUE_COMPUTED = value
			' Keeps the working copy in step, so a newly set computed value is what VALUE returns
			' in delegate mode.
			VALUE_COMPUTED_TEMP = value
		End Set
	End Property

	<Obsolete>
	Private _VALUE_MAIN As String
	<Obsolete>
	Public Property VALUE_MAIN As String
		Get
			' Read and written by VALUE only while no language delegate is attached.
			Return _VALUE_MAIN
		End Get
		Protected Set(value As String)
			_VALUE_MAIN = value
		End Set
	End Property


	#Region "IEventRules Implementation"

	Private Property mWHAT As String

	Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' Once WHAT holds the DELETE description, later assignments are ignored, so a deletion
			' mark cannot be replaced.
			If mWHAT <> EnumExtensions.GetDescription(Common.Enums.What.DELETE) Then
				mWHAT = value
			End If
		End Set
	End Property

	Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION

	Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ
	#End Region


	Public Property EnableHistory As Boolean Implements RnD.Common.History.IAuditable.EnableHistory
	''' <summary>
	''' The entity audits itself, returning this same instance.
	''' </summary>
	Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	Public Overrides Function ToString() As String
		' The display text comes from RnDConnection.GetStringFunction.
		Return RnDConnection.GetStringFunction(Me)
	End Function

	#Region "Navigation Properties"
	''' <summary>
	''' The definition row that Format, ConfigurationalEntity and ParentView all read from.
	''' </summary>
	Overridable Property RndvAu() As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
	Overridable Property RndvSch() As RndvSch
	Overridable Property RndvSchAuLang() As ICollection(Of RndvSchAuLang)
	#End Region

End Class
