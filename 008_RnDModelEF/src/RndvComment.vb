' Models a standard comment keyed by COMMENT_GROUP and SEQ, whose one localizable text,
' STD_COMMENT, is routed through a language delegate. When IHasLanguageEntity has set
' UpdateLanguageInstanceDelegate, reads return the computed copy and writes go to the delegate
' together with the property's metadata. Otherwise reads and writes use the main column.
' AttachLanguageEntity adds language rows to the navigation set, and LanguageView exposes that set
' as a new list.
Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

Partial Public Class RndvComment
	Inherits BaseEntity
	Implements IHasLanguageEntity

#Region "Constructors"

	Public Sub New()
		' The set exists from construction, so AttachLanguageEntity and LanguageView never meet a
		' null collection on a new instance.
		RndvCommentLang = New HashSet(Of RndvCommentLang)
	End Sub

#End Region

#Region "Language Attributes"

	<IgnoreTrack>
	Public Property STD_COMMENT As String
		Get
			If Not UpdateLanguageInstanceDelegate Is Nothing Then   'this Is NOT being loaded...
				Return STD_COMMENT_COMPUTED				'  and we have a entityLanguage Instance
			Else
				Return STD_COMMENT_MAIN					'  or No Language at all... read from Table... (avoid language overhead for Loading for Selection Entities)
			End If
		End Get
		Set(value As String)
			' Blank or whitespace-only input, such as "  ", becomes Nothing, so empty text is
			' never stored.
			If String.IsNullOrWhiteSpace(value) Then value = Nothing

			' Single throws if the metadata cache has no entry, or more than one entry, named
			' STD_COMMENT for RndvComment.
			If Not UpdateLanguageInstanceDelegate Is Nothing Then   'this Is NOT being loaded...

				'store in the EntityLanguage Instance
				UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvComment").Single(Function(x) x.Name = "STD_COMMENT"), value, Me)
			Else
				'store it in the Table
				STD_COMMENT_MAIN = value
			End If

			' Both branches update the computed copy, so the getter returns the new value right
			' after a set, whichever store was written.
			STD_COMMENT_COMPUTED = value
		End Set
	End Property
	<IgnoreSerialization>
	Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

	Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
		Get
			' Each call builds a new list, so adding to the result leaves RndvCommentLang
			' unchanged; use AttachLanguageEntity instead.
			Return Me.RndvCommentLang.Cast(Of ILanguageEntity).ToList
		End Get
	End Property

	Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
		If aLangEntity Is Nothing = False Then
			' A Nothing argument is skipped, but any other type that is not RndvCommentLang makes
			' CType throw.
			Me.RndvCommentLang.Add(CType(aLangEntity, RndvCommentLang))
		End If
	End Sub

#End Region

#Region "Properties"

	<EntityKey(1)>
	Public Property COMMENT_GROUP As String

	''' <summary>
	''' Second part of the composite key after COMMENT_GROUP.
	''' </summary>
	<EntityKey(2)>
	Public Property SEQ As DECIMAL

	'Language Support Fields
	<Obsolete("Only the EntityLanguage Services should access this field directly")>
	Public Property STD_COMMENT_COMPUTED As String
	<Obsolete("Only the EntityLanguage Services should access this field directly")>
	Public Property STD_COMMENT_MAIN As String


#End Region

#Region "NavigationProperties"

	Public Overridable Property RndvCommentLang() As ICollection(Of RndvCommentLang)

#End Region


#Region "Complex Properties"

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function


#End Region

End Class
