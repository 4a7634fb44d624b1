' Looks up the cached list of localizable properties for an entity type.
Imports System.Collections.Generic
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.MetaData
Namespace Task

Public Class LocalizablePropertyGetter
    Implements ILocalizablePropertyGetter

    ''' <summary>
    ''' Gets localizable properties.
    ''' </summary>
    ''' <param name="aEntityType">Entity type without localization postfix.</param>
    Public Function GetLocalizableProperties(ByVal aEntityType As Type) As List(Of PropertyInfo) Implements ILocalizablePropertyGetter.GetLocalizableProperties
        ' The cache is keyed by the simple type name, so same-named types in different namespaces
        ' share one entry, and an unknown type gets a new empty list instead of Nothing.
        If LanguageMetadataCache.LocalizableProperties.ContainsKey(aEntityType.Name) Then
            Return LanguageMetadataCache.LocalizableProperties(aEntityType.Name)
        Else
            Return New List(Of PropertyInfo)()
        End If
    End Function

End Class

End Namespace
