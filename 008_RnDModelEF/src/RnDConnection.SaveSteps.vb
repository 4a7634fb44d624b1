' Holds the steps the data context runs around a save. ExecutePreSaveOperations runs
' TryFixInitialStatus, hashing, access-right setup, language generation and history collection, in
' that order, against the change tracker. Access-right setup fills the shared
' EntitiesWithAccessRights list, which ClearViewAccessRights later uses and then empties. History
' collection fills HistoryEntities, which SaveAuditableEntities writes, detaches and clears.
' History must be gathered before the business save, because it filters the tracker for entries
' still in the Added state.
Imports System.Data.Entity
Imports System.Data.Entity.Core.EntityClient
Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Infrastructure
Imports System.Linq.Expressions
Imports System.Resources
Imports LorriVio.Logger
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.AuthorizationRights.StateMachine
Imports RnD.Model.EF.Delegates
Imports RnD.Model.EF.DraftResolve
Imports RnD.Model.EF.DTO
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF.History
Imports RnD.Model.EF.MetaData
Imports Z.EntityFramework.Extensions

Partial Public Class RnDConnection
    Inherits DbContext

#Region "Other"

    ''' <summary>
    ''' For each newly added entity it builds a stub access-right row with the same key values, the
    ''' view profile in UP and the unspecified user in US. It marks each stub for deletion and
    ''' removes them all with one batch save.
    ''' </summary>
    Private Sub ClearViewAccessRights()
        Dim lObjectsToDetach As New List(Of Object)
        For Each lEntityWithAccessRights In EntitiesWithAccessRights

            Dim lArType As Type = EntityMetaData.GetMetadata(ObjectContext.GetObjectType(lEntityWithAccessRights.GetType())).AccessRightProperty.GenericType
            Dim lDbSetAr As DbSet = Me.Set(ObjectContext.GetObjectType(lArType))
            Dim lPrimaryKeys As List(Of PrimaryKey) = lEntityWithAccessRights.GetPrimaryKey()

            Dim lAccessRightEntity As IAccessRightEntity = CType(Activator.CreateInstance(lArType), IAccessRightEntity)

            For Each lPk As PrimaryKey In lPrimaryKeys
                ' Keys are copied by property name, so the access-right type must have a property
                ' with the same name as each key of the owning entity.
                lAccessRightEntity.GetType().GetProperty(lPk.Name).SetValue(lAccessRightEntity, lPk.Value)
            Next
            lAccessRightEntity.UP = AccessRight_ViewUserProfileId
            lAccessRightEntity.US = AccessRight_UserId_Unspecified

            ' IsEntityAttached takes its argument ByRef, so on a match the stub is swapped for the
            ' instance already tracked, and Remove then acts on that tracked instance.
            If Not IsEntityAttached(lAccessRightEntity, lDbSetAr) Then
                lDbSetAr.Attach(lAccessRightEntity)
            End If

            lObjectsToDetach.Add(lAccessRightEntity)
            lDbSetAr.Remove(lAccessRightEntity)
        Next
        ObjectContext.BatchSaveChanges(System.Data.Entity.Core.Objects.SaveOptions.None)
        EntitiesWithAccessRights.Clear()

        ' Detach is only called on entries still tracked, since detaching an untracked object
        ' raises an error.
        For Each lItem In lObjectsToDetach
            If Entry(lItem).State <> EntityState.Detached Then
                ObjectContext.Detach(lItem)
            End If
        Next
    End Sub

    ''' <summary>
    '''   A place for all steps that need to be done before each save
    ''' </summary>
    ''' <remarks>
    '''   The save operation acts as a transaction, if an exception is thrown the
    '''   entity is not persisted
    ''' </remarks>
    Private Sub ExecutePreSaveOperations(aWhyReason As String, Optional aSkipMultiLanguage As Boolean = False,
                                         Optional aSkipAccessRights As Boolean = False)
        ' History comes last so that any entries the earlier steps add to the tracker are also
        ' picked up for auditing.
        TryFixInitialStatus()

        HashManager.ComputeHashes(Me)

        If Not aSkipAccessRights Then
            InitializeDataAccessRights()
        End If

        If Not aSkipMultiLanguage Then
            LanguageCreator.TryGenerateLanguageEntities()
        End If

        ' If we want history the entities are set with the changes that are tirggered here
        If IsHistoryEnabled Then
            HistoryEntities.AddRange(GetHistoryEntities(aWhyReason))
        End If
    End Sub

    ''' <summary>
    '''   Query to see which entities need to set the data access rights if there any and call the initialization
    ''' </summary>
    Friend Sub InitializeDataAccessRights()
        ' ToList takes a snapshot of the Added entities, so the list keeps its content for
        ' ClearViewAccessRights after the save has changed the entry states.
        EntitiesWithAccessRights =
            ChangeTracker.Entries(Of IEntityWithAccessRights)().Where(
                                  Function(aEntry) aEntry.State = EntityState.Added).Select(Function(aEntry) aEntry.Entity).ToList()

        If EntitiesWithAccessRights.Any() Then
            mDelegatesContainer.DataAccessRightsInitializer.Invoke(EntitiesWithAccessRights)
        End If
    End Sub

    ''' <summary>
    ''' Matches on every key. Values whose text differs still match when both are Decimal and
    ''' numerically equal, so 5D and 5.00D give "5" and "5.00" but are treated as the same key. With
    ''' an empty key list, the first local entry matches.
    ''' </summary>
    Private Function IsEntityAttached(ByRef aArEntity As IAccessRightEntity, aDbSet As DbSet) As Boolean
        Dim lPrimaryKeys As List(Of PrimaryKey) = aArEntity.GetPrimaryKey

        For Each lEntry As Object In aDbSet.Local
            Dim lSameEntries = True
            For Each lPk As PrimaryKey In lPrimaryKeys
                Dim lProp As Object = lEntry.GetType().GetProperty(lPk.Name).GetValue(lEntry)

                If lProp.ToString() <> lPk.Value.ToString() Then
                    If lProp.GetType() IsNot GetType(Decimal) OrElse lPk.Value.GetType() IsNot GetType(Decimal) OrElse Not Convert.ToDecimal(lProp) = Convert.ToDecimal(lPk.Value) Then
                        lSameEntries = False
                        Exit For
                    End If
                End If
            Next
            If lSameEntries Then
                aArEntity = TryCast(lEntry, IAccessRightEntity)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    '''   Make sure that the initial lifecycle status is set
    ''' </summary>
    Private Sub TryFixInitialStatus()
        ' Looks at tracked lifecycle entities in any entry state, not only added ones, and gives
        ' each one without SS the fixed code 1000002.
        Dim lLifecycleEntries =
            (From lEntry In ChangeTracker.Entries(Of IEntityWithLifecycle)()
             Where Not lEntry.Entity.SS.HasValue
             Select lEntry.Entity)

        For Each lEntry In lLifecycleEntries
            lEntry.SS = 1000002
        Next
    End Sub

#End Region
#Region "Histtory"

    ''' <summary>
    '''   This function will save the auditable entities to database
    ''' </summary>
    ''' <remarks>
    '''   Due to the case when fallback is executed and the IDs are not right, the approach is to use the ID of audit entities generated from history instead of saving the actual business entity
    ''' </remarks>
    Private Sub SaveAuditableEntities()
        ' Extended rows are always queued, and the standard row only when WHAT has text. The
        ' entity set name is the CLR class name, so each audit class name must match its set.
        For Each lHistoryEntity In HistoryEntities
            Dim lAuditEntity As IStandardAuditEntity = lHistoryEntity.StandardAuditEntity
            If lHistoryEntity.ExtendedAuditEntities IsNot Nothing Then
                For Each lExtendedAuditEntity In lHistoryEntity.ExtendedAuditEntities
                    ObjectContext.AddObject(lExtendedAuditEntity.GetType().Name, lExtendedAuditEntity)
                Next
            End If

            If Not String.IsNullOrEmpty(lAuditEntity.WHAT) Then
                ObjectContext.AddObject(lHistoryEntity.StandardAuditEntity.GetType().Name, lHistoryEntity.StandardAuditEntity)
            End If
        Next
        ObjectContext.BatchSaveChanges(System.Data.Entity.Core.Objects.SaveOptions.None)

        ' Detaching after the batch save keeps audit rows from being tracked again by later saves
        ' in the same context.
        For Each lHistoryEntity In HistoryEntities
            If Entry(lHistoryEntity.StandardAuditEntity).State <> EntityState.Detached Then
                ObjectContext.Detach(lHistoryEntity.StandardAuditEntity)
            End If

            If lHistoryEntity.ExtendedAuditEntities IsNot Nothing Then
                For Each lExtendedAuditEntity In lHistoryEntity.ExtendedAuditEntities
                    If Entry(lExtendedAuditEntity).State <> EntityState.Detached Then
                        ObjectContext.Detach(lExtendedAuditEntity)
                    End If
                Next
            End If

        Next
        HistoryEntities.Clear()
    End Sub

    ''' <summary>
    ''' With no delegate container the result is empty.
    ''' </summary>
    Private Function GetHistoryEntities(aWhyReason As String) As List(Of HistoryObject)
        Dim lHistoryEntities As List(Of HistoryObject)

        If mDelegatesContainer Is Nothing Then
            lHistoryEntities = New List(Of HistoryObject)()
        Else
            lHistoryEntities = New List(Of HistoryObject)()
            mDelegatesContainer.SetAddedEntriesForHistory.Invoke(
                ChangeTracker.Entries().Where(Function(x) x.State = EntityState.Added).ToList())
            ' This query is deferred, so ManageHistory runs per entry only inside AddRange. That
            ' is before SetAddedEntriesForHistory is reset to Nothing, so the delegate still sees
            ' the added entries.
            Dim lNewExtendedEntities =
                ChangeTracker.Entries().Select(Function(lDbEntityEntry) mDelegatesContainer.ManageHistory.Invoke(lDbEntityEntry, aWhyReason)).Where(
                    Function(lHistoryEntity1) lHistoryEntity1 IsNot Nothing)

            If mDelegatesContainer.ManageHistory IsNot Nothing Then
                lHistoryEntities.AddRange(lNewExtendedEntities)
            End If

            mDelegatesContainer.SetAddedEntriesForHistory.Invoke(Nothing)
        End If

        Return lHistoryEntities
    End Function

#End Region


    ''' <summary>
    ''' Hooks materialization, loads language metadata and sets up the Z.EntityFramework license,
    ''' which the batch saves depend on.
    ''' </summary>
    Private Sub Init()
        AddHandler ObjectContext.ObjectMaterialized, AddressOf Materialized
        LanguageMetadata.InitializedLanguageMetadata()
        Init_Z_EntityFrameworkLicense()
    End Sub

    ''' <summary>
    ''' Created on first use and reused for the lifetime of this context.
    ''' </summary>
    Private ReadOnly Property LanguageCreator As DataLocalization.LanguageCreator
        Get
            If mLanguageCreator Is Nothing Then
                mLanguageCreator = New DataLocalization.LanguageCreator(Me)
            End If

            Return mLanguageCreator
        End Get
    End Property

End Class
