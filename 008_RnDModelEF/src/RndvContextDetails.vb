' Models one detail line of a context, keyed by CONTEXT and SEQ and linked to its parent
' RndvContext. The localizable DESCRIPTION is routed through a language delegate. When
' IHasLanguageEntity has set that delegate, reads return the computed copy and writes are passed
' to the delegate. Otherwise the main column is used. IS_MANDATORY is a typed view over the string
' column IS_MANDATORY_STR. AttachLanguageEntity fills the language set that LanguageView returns
' as a new list.
Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

Partial Public Class RndvContextDetails
	Inherits BaseEntity
	Implements IHasLanguageEntity

#Region "Constructors"

	Public Sub New()
		' The set exists from construction, so attaching language rows works before any load.
		RndvContextDetailsLang = New HashSet(Of RndvContextDetailsLang)
	End Sub

#End Region

#Region "Language Attributes"

	<IgnoreTrack>
	Public Property DESCRIPTION As String
		Get
			If Not UpdateLanguageInstanceDelegate Is Nothing Then   'this Is NOT being loaded...
				Return DESCRIPTION_COMPUTED				'  and we have a entityLanguage Instance
			Else
				Return DESCRIPTION_MAIN					'  or No Language at all... read from Table... (avoid language overhead for Loading for Selection Entities)
			End If
		End Get
		Set(value As String)
			' Whitespace-only text is stored as Nothing rather than as an empty string.
			If String.IsNullOrWhiteSpace(value) Then value = Nothing

			' Single throws unless exactly one DESCRIPTION entry exists for RndvContextDetails in
			' the metadata cache.
			If Not UpdateLanguageInstanceDelegate Is Nothing Then   'this Is NOT being loaded...

				'store in the EntityLanguage Instance
				UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvContextDetails").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
			Else
				'store it in the Table
				DESCRIPTION_MAIN = value
			End If

			' The computed copy is set in both branches, so the getter shows the new value at
			' once.
			DESCRIPTION_COMPUTED = value
		End Set
	End Property
	<IgnoreSerialization>
	Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

	Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
		Get
			' This is a new list on each call, so changes to it do not reach
			' RndvContextDetailsLang.
			Return Me.RndvContextDetailsLang.Cast(Of ILanguageEntity).ToList
		End Get
	End Property

	Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
		If aLangEntity Is Nothing = False Then
			' Nothing is ignored, but a wrong entity type makes CType throw.
			Me.RndvContextDetailsLang.Add(CType(aLangEntity, RndvContextDetailsLang))
		End If
	End Sub

#End Region

#Region "Properties"

	<EntityKey(1)>
	Public Property CONTEXT As DECIMAL

	''' <summary>
	''' Second key part; SEQ orders details within one CONTEXT.
	''' </summary>
	<EntityKey(2)>
	Public Property SEQ As DECIMAL

	Public Property KEY_TP As Nullable(Of DECIMAL)

	'Language Support Fields
	<Obsolete("Only the EntityLanguage Services should access this field directly")>
	Public Property DESCRIPTION_COMPUTED As String
	<Obsolete("Only the EntityLanguage Services should access this field directly")>
	Public Property DESCRIPTION_MAIN As String

	Public Property KEY_ID As Nullable(Of DECIMAL)

	<Obsolete("Only the generated Enum Property should access this property")>
	Public Property IS_MANDATORY_STR As String
	''' <summary>
	''' Only IS_MANDATORY_STR holds data. Each get converts it again and each set overwrites it, so
	''' the typed and string forms cannot drift apart.
	''' </summary>
	<IgnoreSerialization>
	Public Property IS_MANDATORY As Common.Enums.NullableBool
		Get
			Return Enums.EdmFunctions.ConvertNullableBool(Me.IS_MANDATORY_STR)
		End Get
		Set(Value As Common.Enums.NullableBool)
			Me.IS_MANDATORY_STR = Value.GetDescription
		End Set
	End Property
#End Region

#Region "NavigationProperties"

	Public Overridable Property RndvContextDetailsLang() As ICollection(Of RndvContextDetailsLang)
	''' <summary>
	''' Parent context; its key corresponds to the CONTEXT value above.
	''' </summary>
	Public Overridable Property RndvContext() As RndvContext

#End Region


#Region "Complex Properties"

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function


#End Region

End Class
