' Finds the tracked or stored entity that matches a DTO or an entity instance, by key, through the
' session's Entity Framework context. Both GetEntity overloads read the entity type and key values
' by reflection, then call DbSet.Find on the matching set with automatic change detection briefly
' switched off. They return Nothing when nothing is found or when the found object is not an
' IEntity.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.MetaData
Imports RnD.Common.MetaData
Imports RnD.Model
Imports System.Data.Entity
Imports System.Data.Entity.Core

Namespace Common
    Public Class EntityAccessor
        Inherits BusinessObject

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function GetEntity(aDto As IBaseDTO) As IEntity
            ' The DTO is mapped to a new entity only to read its type metadata and key. The mapped
            ' object itself is neither attached nor returned.
            Dim lMappedEntity As IEntity = CustomMapper.MapDto(aDto)
            Dim lEntityMetaData As EntityMetaData = ReflectionHelper.GetEntityMetaData(lMappedEntity)
            Dim lEntityKey As Core.EntityKey = ReflectionHelper.GetEntityKey(lMappedEntity)
            Dim lSet As DbSet = Session.Context.Set(lEntityMetaData.Type)
            ' When this flag is on, Find runs DetectChanges over all tracked entities. The
            ' previous value is saved here and restored in Finally, even if Find throws.
            Dim lAutoDetectChanges As Boolean = Session.Context.Configuration.AutoDetectChangesEnabled
            Dim lEntity As Object = Nothing
            Try
                Session.Context.Configuration.AutoDetectChangesEnabled = False
                ' Key values are passed in EntityKey order. Find checks entities already in the
                ' context before it queries the store.
                lEntity = lSet.Find(lEntityKey.EntityKeyValues.Select(Function(s) s.Value).ToArray)
            Finally
                Session.Context.Configuration.AutoDetectChangesEnabled = lAutoDetectChanges
            End Try

            Dim lResult As IEntity = Nothing
            If lEntity IsNot Nothing Then
                lResult = TryCast(lEntity, IEntity)
            End If
            Return lResult
        End Function

        ''' <summary>
        ''' Performs the same lookup as the DTO overload, but takes the type and key straight from
        ''' an existing entity instance.
        ''' </summary>
        Public Function GetEntity(aEntity As IEntityWithLifecycle) As IEntity
            Dim lEntityMetaData As EntityMetaData = ReflectionHelper.GetEntityMetaData(aEntity)
            Dim lEntityKey As Core.EntityKey = ReflectionHelper.GetEntityKey(aEntity)
            Dim lSet As DbSet = Session.Context.Set(lEntityMetaData.Type)
            Dim lAutoDetectChanges As Boolean = Session.Context.Configuration.AutoDetectChangesEnabled
            Dim lEntity As Object = Nothing
            Try
                Session.Context.Configuration.AutoDetectChangesEnabled = False
                lEntity = lSet.Find(lEntityKey.EntityKeyValues.Select(Function(s) s.Value).ToArray)
            Finally
                Session.Context.Configuration.AutoDetectChangesEnabled = lAutoDetectChanges
            End Try

            Dim lResult As IEntity = Nothing
            If lEntity IsNot Nothing Then
                lResult = TryCast(lEntity, IEntity)
            End If
            Return lResult
        End Function

    End Class
End Namespace
