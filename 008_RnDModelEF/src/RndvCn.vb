Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

Partial Public Class RndvCn
	Inherits BaseEntity
	Implements IHasLanguageEntity, IHasSequence

#Region "Constructors"

	''' <summary>
	''' Navigation sets start empty, so a new entity can take related rows without a null check.
	''' </summary>
	Public Sub New()
		RndvCsCn = New HashSet(Of RndvCsCn)
		RndvCnLang = New HashSet(Of RndvCnLang)
	End Sub

#End Region

#Region "Language Attributes"

	<IgnoreTrack>
	Public Property SHORT_DESC As String
		Get
			If Not UpdateLanguageInstanceDelegate Is Nothing Then   'this Is NOT being loaded...
				Return SHORT_DESC_COMPUTED				'  and we have a entityLanguage Instance
			Else
				Return SHORT_DESC_MAIN					'  or No Language at all... read from Table... (avoid language overhead for Loading for Selection Entities)
			End If
		End Get
		Set(value As String)
			' Empty or whitespace-only text is stored as Nothing, so "" and "   " reach
			' neither store.
			If String.IsNullOrWhiteSpace(value) Then value = Nothing

			' Single throws unless "RndvCn" has exactly one localizable property named
			' "SHORT_DESC"; renaming this property means renaming it in the metadata too.
			If Not UpdateLanguageInstanceDelegate Is Nothing Then   'this Is NOT being loaded...

				'store in the EntityLanguage Instance
				UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCn").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
			Else
				'store it in the Table
				SHORT_DESC_MAIN = value
			End If

			' Set on both paths, so COMPUTED always holds the last value written, whichever
			' store received it.
			SHORT_DESC_COMPUTED = value
		End Set
	End Property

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
			If String.IsNullOrWhiteSpace(value) Then value = Nothing

			' Same lookup as SHORT_DESC, by the literal "DESCRIPTION".
			If Not UpdateLanguageInstanceDelegate Is Nothing Then   'this Is NOT being loaded...

				'store in the EntityLanguage Instance
				UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCn").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
			Else
				'store it in the Table
				DESCRIPTION_MAIN = value
			End If

			DESCRIPTION_COMPUTED = value
		End Set
	End Property
	<IgnoreSerialization>
	Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

	Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
		Get
			' ToList builds a new list; adding to or removing from it leaves RndvCnLang
			' unchanged.
			Return Me.RndvCnLang.Cast(Of ILanguageEntity).ToList
		End Get
	End Property

	Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
		If aLangEntity Is Nothing = False Then
			' The cast throws for a language entity that is not an RndvCnLang; Nothing is
			' skipped.
			Me.RndvCnLang.Add(CType(aLangEntity, RndvCnLang))
		End If
	End Sub

#End Region

#Region "Properties"

	<EntityKey(1)>
	Public Property CN As DECIMAL

	'Language Support Fields
	<Obsolete("Only the EntityLanguage Services should access this field directly")>
	Public Property SHORT_DESC_COMPUTED As String
	<Obsolete("Only the EntityLanguage Services should access this field directly")>
	Public Property SHORT_DESC_MAIN As String

	<Obsolete("Only the EntityLanguage Services should access this field directly")>
	Public Property DESCRIPTION_COMPUTED As String
	<Obsolete("Only the EntityLanguage Services should access this field directly")>
	Public Property DESCRIPTION_MAIN As String


#End Region

#Region "NavigationProperties"

	Public Overridable Property RndvCsCn() As ICollection(Of RndvCsCn)
	Public Overridable Property RndvCnLang() As ICollection(Of RndvCnLang)

#End Region


#Region "Complex Properties"

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function


#End Region

End Class
