' Stores an attribute value (AU, AU_VERSION, AUSEQ) for a pairing of an RT row with a child RT
' row. The composite key is RT, VERSION, RT_CHILD and SEQ. VALUE is localizable: with a language
' delegate attached, writes are handed to the delegate and reads come from a cached copy; without
' one, VALUE_MAIN is used directly. Language rows collect in RndvRtRtAuLang, and their VALUE maps
' to the parent attribute's DEFAULT_VALUE. WHAT, TR_SEQ and EV_SEQ feed the history types named on
' the class.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvRtHs))>
<HistoryDetails(GetType(RndvRtRtAuHsDetails))>
Partial Public Class RndvRtRtAu
	Inherits BaseEntity
	Implements IHasLocalizableValue
	Implements IHasParentLanguageEntity
	Implements IEntity
	Implements IAuditable
	Implements IHasAuditableEntity
	Implements IHasInternalAttributeEntity(Of RndvAu)

	''' <summary>
	''' An empty collection from the start keeps AttachLanguageEntity and LanguageView from meeting
	''' Nothing on a new instance.
	''' </summary>
	Public Sub New()
		Me.RndvRtRtAuLang = New HashSet(Of RndvRtRtAuLang)
	End Sub

#Region "Localizable Entity Handling"

	''' <summary>
	''' Only the IHasInternalAttributeEntity interface assigns this; until then ParentView yields
	''' Nothing.
	''' </summary>
	Private Property RndvAuInternal As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu
	Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
		Get
			Return RndvAuInternal
		End Get
	End Property

	<IgnoreSerialization>
	Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
		Get
			' GetOrAdd keys on the type name, so only the first map built is stored and returned.
			' It pairs RndvRtRtAuLang.VALUE with RndvAuLang.DEFAULT_VALUE.
			Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(GetType(RndvRtRtAu).Name,
																		New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {
																			{GetType(RndvRtRtAuLang).GetProperty(NameOf(VALUE)), GetType(RndvAuLang).GetProperty(NameOf(RndvAuLang.DEFAULT_VALUE))}
																		})
		End Get
	End Property

	''' <summary>
	''' Shadow copy of the latest VALUE or VALUE_COMPUTED write, read back only in delegate mode.
	''' </summary>
	Private Property VALUE_COMPUTED_TEMP As String

	<NotMapped>
	<Language(True)>
	Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
		Get
			' When a delegate is attached, the stored main column is not consulted.
			If AddLanguageInstanceDelegate IsNot Nothing Then
				Return VALUE_COMPUTED_TEMP
			End If
			Return VALUE_MAIN
		End Get
		Set(value As String)
			' Whitespace-only or empty input becomes Nothing before either branch runs.
			If String.IsNullOrWhiteSpace(value) Then
				value = Nothing
			End If
			If AddLanguageInstanceDelegate IsNot Nothing Then
				' Single throws unless the cache holds exactly one VALUE property for this type.
				' The delegate then owns storage of the value.
				AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvRtRtAu)).Single(Function(x) x.Name = NameOf(VALUE)), value, Me)
			Else
				VALUE_MAIN = value
			End If
			' Written after either branch, so a getter call in delegate mode sees the new value.
			VALUE_COMPUTED_TEMP = value
		End Set
	End Property

	Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
		Get
			' Falls back to an empty string when RndvAu is not loaded.
			Return If(RndvAu IsNot Nothing, RndvAu.FORMAT, String.Empty)
		End Get
	End Property

	<IgnoreSerialization>
	Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

	<IgnoreSerialization>
	Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
		Get
			' Copies into a new list, so callers must use AttachLanguageEntity to add rows.
			Return RndvRtRtAuLang.Cast(Of ILanguageEntity).ToList()
		End Get
	End Property

	Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
		' Skips Nothing. Add converts the item to RndvRtRtAuLang, which fails for other
		' ILanguageEntity types.
		If aLangEntity IsNot Nothing Then RndvRtRtAuLang.Add(aLangEntity)
	End Sub

#End Region

	Public Property RT As Decimal
	<EntityKey(1)>
	Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
		Get
			' Same backing field as RT, so both properties always hold one value.
			Return _RT
		End Get
		Set(value As Decimal)
			_RT = value
		End Set
	End Property

	''' <summary>
	''' Key order is ROOT_PARENT_ID, VERSION, RT_CHILD, SEQ.
	''' </summary>
	<EntityKey(2)>
	Public Property VERSION As Decimal

	<EntityKey(3)>
	Public Property RT_CHILD As Decimal

	<EntityKey(4)>
	Public Property SEQ As Decimal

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
			' Loading the computed value also refreshes what VALUE returns in delegate mode.
			VALUE_COMPUTED_TEMP = value
		End Set
	End Property

	Private _VALUE_MAIN As String

	<Obsolete>
	Public Property VALUE_MAIN As String
		Get
			Return _VALUE_MAIN
		End Get
		Protected Set(value As String)
			_VALUE_MAIN = value
		End Set
	End Property

	Public Property RT_CHILD_VERSION As Decimal

	Private mWHAT As String

	Public Property WHAT As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' After WHAT holds the DELETE description, it can no longer be changed, for example
			' back to an update marker.
			If Me.mWHAT = Global.RnD.Common.Enums.What.DELETE.GetDescription Then Return
			mWHAT = value
		End Set
	End Property

	Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

#Region "History Handling"

	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
	''' <summary>
	''' True by default, so history is recorded unless turned off.
	''' </summary>
	Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
	<IgnoreSerialization>
	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

#End Region

	Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

	Public Overridable Property RndvRtRtAuLang As ICollection(Of RndvRtRtAuLang)
	Public Overrides Function ToString() As String
		' Formatting is delegated to the connection's shared string function.
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class
