' Adapter that gives the transferer its reflection and metadata helpers. Entity types are first
' unwrapped with ObjectContext.GetObjectType, so a runtime proxy resolves to its mapped entity
' type before the language type or the cached property list is looked up.
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Common.Interfaces
Imports System.Reflection
Imports RnD.Common.MetaData
Imports RnD.Common
Imports RnD.Model.EF.DataLocalization
Imports RnD.Model.EF.MetaData
Imports RnD.Common.DataLocalization

Public Class LanguageTransferUtils : Implements ILanguageTransferUtils
    Public Function GetLanguageEntityType(ByVal aParentEntity As IHasLanguageEntity) As Type Implements ILanguageTransferUtils.GetLanguageEntityType
        Return LanguageCreator.GetLanguageType(System.Data.Entity.Core.Objects.ObjectContext.GetObjectType(aParentEntity.GetType()), aParentEntity).LanguageEntityType
    End Function


    Public Function GetLocalizableProperties(ByVal aEntity As IHasLanguageEntity) As List(Of PropertyInfo) Implements ILanguageTransferUtils.GetLocalizableProperties
        Dim TypeName = System.Data.Entity.Core.Objects.ObjectContext.GetObjectType(aEntity.GetType()).Name
        ' The cache is keyed by the unwrapped type's name.
        Return LanguageMetadataCache.LocalizableLanguageProperties(TypeName)
    End Function

    Public Sub MapPrimaryKeys(aEntityWithKeys As IEntity, aTargetEntity As IEntity) Implements ILanguageTransferUtils.MapPrimaryKeys
        EntityMetaData.MapPrimaryKeys(aEntityWithKeys, aTargetEntity)
    End Sub

    Public Function CreateLanguageEntityInstance(aType As Type) As ILanguageEntity Implements ILanguageTransferUtils.CreateLanguageEntityInstance
        ' The type needs a public parameterless constructor, and DirectCast throws if it does not
        ' implement ILanguageEntity.
        Return DirectCast(Activator.CreateInstance(aType), ILanguageEntity)
    End Function
End Class
