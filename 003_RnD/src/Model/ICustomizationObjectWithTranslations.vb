' Lets an object return all its translations or the one for a language id, and save a list of
' translations back.
Imports RnD.Common.Interfaces

Namespace Model
    Namespace BaseTypes
        Public Interface ICustomizationObjectWithTranslations
            Function GetAllTranslations() As IEnumerable(Of ITranslation)
            Function GetTranslationInstance(ByVal aLanguageId As Integer) As ITranslation
            Sub SaveTranslations(ByVal aTranslations As List(Of ITranslation))
        End Interface
    End Namespace
End Namespace
