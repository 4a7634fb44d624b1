' Declares lookups of text in a given data language. One method reads a resource entry by key.
' Each GetDescriptionTranslation overload handles one kind of component-list element.
Imports RnD.Common.Interfaces
Imports RnD.Model
Imports RnD.Model.Belmebex

Namespace API.Procedures
    Public Interface IComponentLabelTranslatorProcedures
        Function GetTranslationFromResource(aKey As String, aLanguage As IDataLanguage, Optional aDefaultValue As String = Nothing) As String

        ''' <summary>
        ''' Overloads are chosen at compile time by the static type of the first argument, so
        ''' callers must pass the specific interface type.
        ''' </summary>
        Function GetDescriptionTranslation(aComponent As ISpecificationComponent, aLanguage As IDataLanguage) As String
        Function GetDescriptionTranslation(aAllergen As IAllergen, aLanguage As IDataLanguage) As String
        Function GetDescriptionTranslation(aGroup As IComponentGroup, aLanguage As IDataLanguage) As String
        Function GetDescriptionTranslation(aGroup As IComponentFunction, aLanguage As IDataLanguage) As String
        Function GetDescriptionTranslation(aSynonym As ISynonym, aLanguage As IDataLanguage) As String

        Function GetDescriptionTranslation(aCrossContaminant As ICrossContaminant, aLanguage As IDataLanguage) As String
    End Interface
End Namespace
