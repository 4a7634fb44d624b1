' Declares reflection-based helpers for language entities: a parent's localizable properties as
' PropertyInfo, primary key mapping between two entities, and the language entity type and its
' instance.
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Interfaces

Public Interface ILanguageTransferUtils
    Function GetLocalizableProperties(ByVal aEntity As IHasLanguageEntity) As List(Of PropertyInfo)
    Sub MapPrimaryKeys(ByVal aEntityWithKeys As IEntity, ByVal aTargetEntity As IEntity)
    Function GetLanguageEntityType(aParentEntity As IHasLanguageEntity) As Type
    Function CreateLanguageEntityInstance(aType As Type) As ILanguageEntity
End Interface
