' Looks up translated text for component-related objects and falls back to the object's own
' description or name when no translation matches. Every GetDescriptionTranslation overload ends
' in the list-based GetTranslatedProperty, which searches the translations for the "DESCRIPTION"
' key. GetTranslationFromResource reads prefixed keys from a ResourceManager loaded in the
' constructor. It uses the language's ShortDescription as the culture name.
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Belmebex.EF.ComponentList
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace ComponentLabel
''' <summary>
'''	TSI-35 ComponentLabelTranslator class
''' </summary>
''' <remarks>Transalator class used for translating component properties.</remarks>
Public Class ComponentLabelTranslator
	Inherits BusinessObject

	''' <summary>
	''' Key that every description overload looks up in each translation's LocalizedProperties.
	''' </summary>
	Private Const DESCRIPTION As String = "DESCRIPTION"
	''' <summary>
	''' Set once in the constructor; only GetTranslationFromResource reads it.
	''' </summary>
	Private mResource As Resources.ResourceManager

	Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), aResourceName As String)
		MyBase.new(aSession)

		mResource = GetResource(aResourceName)
	End Sub

	<LogAndDontThrowAspect>
	Public Function GetTranslationFromResource(aKey As String, aLanguage As DataLanguageDTO,
											   Optional aDefaultValue As String = Nothing) As String
		Try
			' Key "Title" is read as "ComponentLabel.Title". An invalid culture name throws and
			' returns aDefaultValue, but a key missing from the resources yields Nothing rather
			' than the default.
			Return mResource.GetString("ComponentLabel." & aKey, New Globalization.CultureInfo(aLanguage.ShortDescription))
		Catch ex As Exception
			Return aDefaultValue
		End Try

	End Function

	<LogAndDontThrowAspect>
	Public Function GetDescriptionTranslation(aComponent As ComponentFullDTO, aLanguage As DataLanguageDTO) As String

		Dim lTranslation = GetTranslatedProperty(aComponent, DESCRIPTION, aLanguage)
		' If() falls back only when the translation is Nothing, so an empty translated string is
		' returned unchanged.
		Return If(lTranslation, aComponent.Description)

	End Function

	<LogAndDontThrowAspect>
	Public Function GetDescriptionTranslation(aAllergen As AllergenDTO, aLanguage As DataLanguageDTO) As String

		Dim lTranslation = GetTranslatedProperty(aAllergen, DESCRIPTION, aLanguage)
		Return If(lTranslation, aAllergen.Description)

	End Function

	<LogAndDontThrowAspect>
	Public Function GetDescriptionTranslation(aSynonym As SynonymFullDTO, aLanguage As DataLanguageDTO) As String

		Dim lTranslation = GetTranslatedProperty(aSynonym, DESCRIPTION, aLanguage)
		Return If(lTranslation, aSynonym.Description)

	End Function

	<LogAndDontThrowAspect>
	Public Function GetDescriptionTranslation(aGroup As ComponentGroup, aLanguage As DataLanguageDTO) As String

		' Groups and functions pass their Translations list directly and fall back to Name instead
		' of Description.
		Dim lTranslation = GetTranslatedProperty(aGroup.Translations, DESCRIPTION, aLanguage)
		Return If(lTranslation, aGroup.Name)

	End Function

	<LogAndDontThrowAspect>
	Public Function GetDescriptionTranslation(aFunction As ComponentFunction, aLanguage As DataLanguageDTO) As String

		Dim lTranslation = GetTranslatedProperty(aFunction.Translations, DESCRIPTION, aLanguage)
		Return If(lTranslation, aFunction.Name)

	End Function

	<LogAndDontThrowAspect>
	Public Function GetDescriptionTranslation(aCrossContaminant As CrossContaminantFullDTO,
											  aLanguage As DataLanguageDTO) As String
		Dim lTranslation = GetTranslatedProperty(aCrossContaminant.Translations, DESCRIPTION, aLanguage)
		Return If(lTranslation, aCrossContaminant.Description)
	End Function

	<LogAndDontThrowAspect>
	Public Function GetTranslatedProperty(aObj As IConfigurationalDTOWithTranslations, aPropertyName As String,
										  aLanguage As DataLanguageDTO) As String
		Return GetTranslatedProperty(aObj.Translations, aPropertyName, aLanguage)
	End Function

	<LogAndDontThrowAspect>
	Public Function GetTranslatedProperty(aTranslations As List(Of TranslationDTO), aPropertyName As String,
										  aLanguage As DataLanguageDTO) As String

		' A null list gives Nothing. A language without an ID is matched against 0. Only the first
		' translation for that language counts: if it lacks the key, the result is Nothing even
		' when a later translation has it.
		Dim lTranslationValue = aTranslations _
								?.Where(Function(tr) tr.LanguageId = aLanguage.ID.GetValueOrDefault() AndAlso tr.LocalizedProperties IsNot Nothing) _
								.Select(Function(tr) tr.LocalizedProperties.FirstOrDefault(
								 Function(x) x.Key = aPropertyName)) _
								.FirstOrDefault()?.Value

		Return lTranslationValue

	End Function

End Class
End Namespace
