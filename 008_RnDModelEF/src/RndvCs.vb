Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

Partial Public Class RndvCs
	Inherits BaseEntity
	Implements IHasLanguageEntity, IHasSequence

#Region "Constructors"

	''' <summary>
	''' All four sets start empty, so a new RndvCs can take related rows without a null check.
	''' </summary>
	Public Sub New()
		RndvLoCs = New HashSet(Of RndvLoCs)
		RndvPtCs = New HashSet(Of RndvPtCs)
		RndvSdCs = New HashSet(Of RndvSdCs)
		RndvCsLang = New HashSet(Of RndvCsLang)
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
			' Whitespace-only text becomes Nothing, so blank input never reaches either store.
			If String.IsNullOrWhiteSpace(value) Then value = Nothing

			' Single throws unless "RndvCs" has exactly one localizable property named
			' "SHORT_DESC"; a rename must be matched in the metadata.
			If Not UpdateLanguageInstanceDelegate Is Nothing Then   'this Is NOT being loaded...

				'store in the EntityLanguage Instance
				UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCs").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
			Else
				'store it in the Table
				SHORT_DESC_MAIN = value
			End If

			' Updated on both paths, so the delegate-present getter always returns the value
			' last set.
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

			' Same lookup, by the literal "DESCRIPTION"; it fails the same way on zero or
			' several matches.
			If Not UpdateLanguageInstanceDelegate Is Nothing Then   'this Is NOT being loaded...

				'store in the EntityLanguage Instance
				UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCs").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
			Else
				'store it in the Table
				DESCRIPTION_MAIN = value
			End If

			' Kept in step with the store written above for the same reason as
			' SHORT_DESC_COMPUTED.
			DESCRIPTION_COMPUTED = value
		End Set
	End Property
	<IgnoreSerialization>
	Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

	Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
		Get
			' ToList returns a snapshot; changes to it do not reach RndvCsLang.
			Return Me.RndvCsLang.Cast(Of ILanguageEntity).ToList
		End Get
	End Property

	Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
		If aLangEntity Is Nothing = False Then
			' The cast throws for any language entity that is not an RndvCsLang; Nothing is
			' skipped.
			Me.RndvCsLang.Add(CType(aLangEntity, RndvCsLang))
		End If
	End Sub

#End Region

#Region "Properties"

	<EntityKey(1)>
	Public Property CS As DECIMAL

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

	Public Overridable Property RndvLoCs() As ICollection(Of RndvLoCs)
	Public Overridable Property RndvPtCs() As ICollection(Of RndvPtCs)
	Public Overridable Property RndvSdCs() As ICollection(Of RndvSdCs)
	Public Overridable Property RndvCsLang() As ICollection(Of RndvCsLang)

#End Region


#Region "Complex Properties"

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function


#End Region

End Class
