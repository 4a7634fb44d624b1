Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace MultiLanguage
    ''' <summary>
    ''' Translation maintenance for configurable DTOs and entities. The update methods also delete
    ''' translation records that are empty, so clearing a value removes its record. DTO overloads
    ''' take IConfigurationalDTOWithTranslations; entity overloads take IHasLanguageEntity.
    ''' </summary>
    Public Interface IMultiLanguage

#Region "Methods"

        ''' <summary>
        ''' Updates the default translations and deletes translation records when empty
        ''' </summary>
        ''' <param name="aDTO"></param>
        ''' <remarks></remarks>
        Sub UpdateTranslations(aDTO As IConfigurationalDTOWithTranslations)

        ''' <summary>
        ''' Updates the default translations of the given entity and deletes translation records when empty
        ''' </summary>
        ''' <param name="aDTO"></param>
        ''' <remarks></remarks>
        Sub UpdateTranslationsOfEntity(aDTO As IConfigurationalDTOWithTranslations, aEntity As IHasLanguageEntity)

        ''' <summary>
        ''' Removes all translations for the given dto
        ''' </summary>
        ''' <param name="aDTO"></param>
        ''' <remarks></remarks>
        Sub RemoveTranslations(aDTO As IConfigurationalDTOWithTranslations)

        ''' <summary>
        ''' Updates the default translations for the given entity and deletes translation records when empty
        ''' </summary>
        ''' <param name="aListTranslations"></param>
        ''' <remarks></remarks>
        Sub UpdateTranslations(aEntity As IHasLanguageEntity, aListTranslations As IEnumerable(Of ITranslation))

        ''' <summary>
        ''' Gets a list of translations of the given dto with their values in different languages
        ''' </summary>
        ''' <param name="aDTO"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTranslations(aDTO As IConfigurationalDTOWithTranslations) As List(Of TranslationDTO)

        ''' <summary>
        ''' Returns only the default translations, for an entity rather than a DTO.
        ''' </summary>
        Function GetDefaultTranslations(aEntity As IHasLanguageEntity) As List(Of TranslationDTO)

        ''' <summary>
        ''' Entity counterpart of GetTranslations for a DTO.
        ''' </summary>
        Function GetTranslations(aEntity As IHasLanguageEntity) As List(Of TranslationDTO)

        ''' <summary>
        ''' Gets a list of translatable dto properties with their current value in the default language
        ''' </summary>
        ''' <param name="aDTO"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetProperties(aDTO As IConfigurationalDTOWithTranslations) As List(Of CustomKeyValuePair(Of String, String))

        ''' <summary>
        ''' Gets a list of translatable dto properties with their current value in the default language
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetProperties(aEntityType As Type) As List(Of CustomKeyValuePair(Of String, String))

#End Region

    End Interface
End Namespace
