' Resolves display text for specification components, allergens, synonyms, component groups,
' component functions and cross contaminants in a requested language. Each
' GetDescriptionTranslation overload pulls a translation collection from its object and passes it
' to the list-based GetTranslatedProperty, which looks up the DESCRIPTION key. If that lookup
' gives Nothing, the overload returns the object's own Description or Name instead.
' GetTranslationFromResource is a separate path that reads label text from a ResourceManager
' rather than from the objects' translations.
Imports RnD.API.Procedures
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.Belmebex
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Customizations.Resources
Imports System.Resources

Class ComponentLabelTranslatorProcedures
  Inherits Procedure
  Implements IComponentLabelTranslatorProcedures

  ''' <summary>
  ''' Key looked up in each translation's LocalizedProperties by every GetDescriptionTranslation
  ''' overload.
  ''' </summary>
  Private Const DESCRIPTION As String = "DESCRIPTION"


  Private mResource As ResourceManager


  Public Sub New(ByVal aBusinessFactorySession As BusinessObjectFactory)
    MyBase.New(aBusinessFactorySession)
  End Sub

  Public Function GetTranslationFromResource(aKey As String, aLanguage As IDataLanguage, Optional aDefaultValue As String = Nothing) As String Implements IComponentLabelTranslatorProcedures.GetTranslationFromResource

    Try
      ' Keys are namespaced with the "ComponentLabel." prefix, and the culture is built from the
      ' language's ShortDescription. ResourceManager.GetString returns Nothing for a missing key
      ' instead of throwing, so aDefaultValue is used only when something throws, such as an
      ' unknown culture name.
      Return mResource.GetString("ComponentLabel." & aKey, New Globalization.CultureInfo(aLanguage.ShortDescription))
    Catch e As Exception
      Return aDefaultValue
    End Try


  End Function

  Public Function GetDescriptionTranslation(aComponent As ISpecificationComponent, aLanguage As IDataLanguage) As String Implements IComponentLabelTranslatorProcedures.GetDescriptionTranslation
    Dim lString = GetTranslatedProperty(aComponent, DESCRIPTION, aLanguage)
    ' Only a Nothing result triggers the fallback, which happens when no translation exists for
    ' the language or the first matching one lacks DESCRIPTION.
    If lString Is Nothing Then
      lString = aComponent.Description
    End If
    Return lString
  End Function

  ''' <summary>
  ''' Get description translation for Allergens
  ''' </summary>
  Public Function GetDescriptionTranslation(aAllergen As IAllergen, aLanguage As IDataLanguage) As String Implements IComponentLabelTranslatorProcedures.GetDescriptionTranslation
    Dim lString = GetTranslatedProperty(aAllergen.Translations, DESCRIPTION, aLanguage)
    If lString Is Nothing Then
      lString = aAllergen.Description
    End If
    Return lString
  End Function

  Public Function GetDescriptionTranslation(aSynonym As ISynonym, aLanguage As IDataLanguage) As String Implements IComponentLabelTranslatorProcedures.GetDescriptionTranslation
    Dim lString = GetTranslatedProperty(aSynonym.Translations, DESCRIPTION, aLanguage)
    If lString Is Nothing Then
      lString = aSynonym.Description
    End If
    Return lString
  End Function

  Public Function GetDescriptionTranslation(aGroup As IComponentGroup, aLanguage As IDataLanguage) As String Implements IComponentLabelTranslatorProcedures.GetDescriptionTranslation
    Dim lString = GetTranslatedProperty(aGroup.Translations, DESCRIPTION, aLanguage)
    If lString Is Nothing Then
      ' Groups fall back to Name, not Description; the same holds for component functions below.
      lString = aGroup.Name
    End If
    Return lString
  End Function

  Public Function GetDescriptionTranslation(aFunction As IComponentFunction, aLanguage As IDataLanguage) As String Implements IComponentLabelTranslatorProcedures.GetDescriptionTranslation
    Dim lString = GetTranslatedProperty(aFunction.Translations, DESCRIPTION, aLanguage)
    If lString Is Nothing Then
      lString = aFunction.Name
    End If
    Return lString
  End Function

  ''' <summary>
  ''' gets the Cross Contanimant translation
  ''' </summary>
  Public Function GetDescriptionTranslation(aCrossContaminant As ICrossContaminant, aLanguage As IDataLanguage) As String Implements IComponentLabelTranslatorProcedures.GetDescriptionTranslation
    Dim lString = GetTranslatedProperty(aCrossContaminant.Translations, DESCRIPTION, aLanguage)
    If lString Is Nothing Then
      lString = aCrossContaminant.Description
    End If
    Return lString
  End Function

  Public Function GetTranslatedProperty(aObj As ICustomizationObjectWithTranslations, aPropertyName As String, aLanguage As IDataLanguage) As String
    ' Lets objects that expose translations only through GetAllTranslations use the shared
    ' list-based lookup.
    Dim lTranslations = aObj.GetAllTranslations()
    Return GetTranslatedProperty(lTranslations, aPropertyName, aLanguage)
  End Function
  Public Function GetTranslatedProperty(aSpecificationComponent As ISpecificationComponent, aPropertyName As String, aLanguage As IDataLanguage) As String
    ' Get the translation
    Dim lTranslations = aSpecificationComponent.Translations
    Return GetTranslatedProperty(lTranslations, aPropertyName, aLanguage)
  End Function

  Public Function GetTranslatedProperty(aTranslations As IEnumerable(Of ITranslation), aPropertyName As String, aLanguage As IDataLanguage) As String
    ' Keeps translations whose LanguageId equals the language ID (a language without an ID
    ' compares as its type's default value). It then maps each translation to its first property
    ' keyed aPropertyName and takes the first mapped result. Only the first matching translation
    ' is consulted, so a second translation in the same language is never searched. A Nothing
    ' translation list yields Nothing.
    Return aTranslations?.Where(Function(tr) tr.LanguageId = aLanguage.ID.GetValueOrDefault() AndAlso tr.LocalizedProperties IsNot Nothing)?.Select(Function(tr) tr.LocalizedProperties.
                                              FirstOrDefault(Function(x) x.Key = aPropertyName))?.
                                              FirstOrDefault()?.Value

  End Function

End Class
