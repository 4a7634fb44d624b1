' Provides the shared create-or-update flow for copying one entity of type T from a source
' database to a target database, each reached through its own unit of work. The rows on both sides
' are located by a query built from the SyncObjectDTO's short description and, for versioned
' entities, its version. The queries and the first matching rows are fetched lazily and kept in
' private fields. CheckTransferability rejects a missing source, CheckIfMustBeTransfered decides
' from row presence and the subclass's CheckIfModified, and Transfer either creates a keyed copy
' of the source row or updates the existing target row. Subclasses supply the repository, the
' shallow copy and the key-setting hooks.
Option Explicit On
Option Strict On

Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
    Public MustInherit Class GenericTransferObject(Of T As {Class, IEntity})
        Implements ITransferObject

        ''' <summary>
        ''' Lazy caches behind the matching properties below; each is filled on first read and
        ''' reused after that.
        ''' </summary>
        Private mObjectFromSourceDB As T
        Private mObjectFromTargetDB As T
        Private mQueryableObjectFromSourceDB As IQueryable(Of T)
        Private mQueryableObjectFromTargetDB As IQueryable(Of T)
        Private mObjectFromTargetLocal As T
        Private mQueryableObjectFromTargetLocal As IQueryable(Of T)

#Region "Transfer"

        ''' <summary>
        ''' Works like QueryableObjectFromTargetDB but is built from ReadLocal instead of Read, with
        ''' the same SHORT_DESC and VERSION filter.
        ''' </summary>
        Protected Overridable ReadOnly Property QueryableObjectFromTargetLocal As IQueryable(Of T)
            Get
                If Me.mQueryableObjectFromTargetLocal Is Nothing Then
                    Me.mQueryableObjectFromTargetLocal = Me.GetLocalQueryableTargetObject(Me.TargetUnitOfWork)
                End If

                Return Me.mQueryableObjectFromTargetLocal
            End Get
        End Property

        ''' <summary>
        ''' The entity that Transfer creates or updates. It is a fresh copy of the source row when
        ''' the target has none, and otherwise the loaded target row. CheckIfMustBeTransfered also
        ''' fills it with the target row when it is still unset.
        ''' </summary>
        Public Overridable Property NewTargetObjectToTransfer As T

#End Region

#Region "Constructors"

        Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            Me.AssociatedTransferObjects = New List(Of ITransferObject)()

            Me.SourceSyncObjectDTO = aSourceSyncObjectDTO
            Me.SourceUnitOfWork = aSourceUoW
            Me.TargetUnitOfWork = aTargetUoW
            Me.SyncCommon = aSyncCommon
            Me.LanguageEntityTransferer = aLanguageEntityTransferer
        End Sub

        ''' <summary>
        ''' Leaves both units of work, SyncCommon and the language transferer unset, so the lazy
        ''' queries and Transfer need those properties assigned before use.
        ''' </summary>
        Public Sub New()
            Me.AssociatedTransferObjects = New List(Of ITransferObject)()
            Me.SourceSyncObjectDTO = New SyncObjectDTO()
        End Sub

#End Region
#Region "Properties"
        Protected Overridable ReadOnly Property QueryableObjectFromSourceDB As IQueryable(Of T)
            Get
                If Me.mQueryableObjectFromSourceDB Is Nothing Then
                    Me.mQueryableObjectFromSourceDB = Me.GetQueryableSourceObject(Me.SourceUnitOfWork)
                End If

                Return Me.mQueryableObjectFromSourceDB
            End Get
        End Property

        Protected Overridable ReadOnly Property QueryableObjectFromTargetDB As IQueryable(Of T)
            Get
                If Me.mQueryableObjectFromTargetDB Is Nothing Then
                    Me.mQueryableObjectFromTargetDB = Me.GetQueryableTargetObject(Me.TargetUnitOfWork)
                End If

                Return Me.mQueryableObjectFromTargetDB
            End Get
        End Property

        Protected MustOverride Property GetAssociationsInvoked As Boolean

        Public Overridable ReadOnly Property ObjectFromSourceDB As T
            Get
                ' A row that is not found leaves the field Nothing, so every later read runs
                ' FirstOrDefault again rather than remembering the miss; the same holds for the
                ' two target properties below.
                If Me.mObjectFromSourceDB Is Nothing Then
                    Me.mObjectFromSourceDB = Me.QueryableObjectFromSourceDB.FirstOrDefault()
                End If

                Return Me.mObjectFromSourceDB
            End Get
        End Property

        Public Overridable ReadOnly Property ObjectFromTargetDB As T
            Get
                If Me.mObjectFromTargetDB Is Nothing Then
                    Me.mObjectFromTargetDB = Me.QueryableObjectFromTargetDB.FirstOrDefault()
                End If

                Return Me.mObjectFromTargetDB
            End Get
        End Property

        Public Overridable ReadOnly Property ObjectFromTargetLocal As T
            Get
                If Me.mObjectFromTargetLocal Is Nothing Then
                    Me.mObjectFromTargetLocal = Me.QueryableObjectFromTargetLocal.FirstOrDefault()
                End If

                Return Me.mObjectFromTargetLocal
            End Get
        End Property

        Protected Overridable Function GetLocalQueryableTargetObject(ByVal aUnitOfWork As IUnitOfWork) As IQueryable(Of T)
            Return WhereSyncObject(aUnitOfWork.GetRepository(Of T)().ReadLocal())
        End Function

        Protected Overridable Function GetQueryableSourceObject(ByVal aUnitOfWork As IUnitOfWork) As IQueryable(Of T)
            Return WhereSyncObject(aUnitOfWork.GetRepository(Of T)().Read())
        End Function
        Protected MustOverride Function GetSourceObjectShallowCopy() As T
        ''' <summary>
        ''' Source and target lookups use the same filter and differ only in the unit of work, so
        ''' one DTO finds the matching rows in both databases.
        ''' </summary>
        Protected Overridable Function GetQueryableTargetObject(ByVal aUnitOfWork As IUnitOfWork) As IQueryable(Of T)
            Return WhereSyncObject(aUnitOfWork.GetRepository(Of T)().Read())
        End Function

        ''' <summary>
        ''' The rows that stand for the synchronised object: its short description and, where the entity
        ''' is versioned, its version. Built by column name, as T names no interface the query could use.
        ''' </summary>
        Private Function WhereSyncObject(ByVal aRows As IQueryable(Of T)) As IQueryable(Of T)
            ' For example, ShortDescription "CP-A" and Version 3 give x => x.SHORT_DESC = "CP-A"
            ' AndAlso x.VERSION = 3 when T has a VERSION property, and only the SHORT_DESC test
            ' when it has none. Expression.Property throws ArgumentException if T has no
            ' SHORT_DESC property.
            Dim lRow = Expressions.Expression.Parameter(GetType(T), "x")
            Dim lCondition As Expressions.Expression = Expressions.Expression.Equal(Expressions.Expression.Property(lRow, "SHORT_DESC"),
                                                                                  Expressions.Expression.Constant(SourceSyncObjectDTO.ShortDescription, GetType(String)))
            If GetType(T).GetProperty("VERSION") IsNot Nothing Then
                lCondition = Expressions.Expression.AndAlso(lCondition, Expressions.Expression.Equal(Expressions.Expression.Property(lRow, "VERSION"),
                                                                                                   Expressions.Expression.Constant(SourceSyncObjectDTO.Version, GetType(Decimal))))
            End If
            ' Passing an expression tree rather than a delegate keeps the filter on the
            ' IQueryable, so the query provider can translate it instead of filtering in memory.
            Return aRows.Where(Expressions.Expression.Lambda(Of Func(Of T, Boolean))(lCondition, lRow))
        End Function



#End Region

#Region "Set specific properties"

        Protected MustOverride Overloads Sub SetSpecificEntityProperties(ByVal aTargetEntity As T, ByVal aSourceEntity As T)

        Protected MustOverride Overloads Sub SetSpecificEntityProperties(ByVal aTargetEntity As T, ByVal aID As Decimal)

#End Region

#Region "Associations"

        Public Overridable Sub DeactivateOldObjectInTargetDatabase() Implements ITransferObject.DeactivateOldObjectInTargetDatabase

        End Sub

#End Region

#Region "Check if modified"

        ''' <summary>
        ''' This base default reports no change, so a subclass that does not override it makes
        ''' CheckIfMustBeTransfered skip any object present in both databases.
        ''' </summary>
        Protected Overridable Function CheckIfModified() As Boolean
            Return False
        End Function

#End Region

#Region "Component life cycle"
        Protected Overridable Sub OperationalLifecycleExists() Implements ITransferObject.OperationalLifecycleExists

        End Sub
#End Region

#Region "Transfer all referenced data"
        ''' <summary>
        ''' The base default returns Nothing, not an empty list.
        ''' </summary>
        Protected Overridable Function GetReferencedData() As List(Of ITransferObject) Implements ITransferObject.GetReferencedData
            Return Nothing
        End Function

        ''' <summary>
        ''' An object with no associations (a component, a specification type) hands on the empty list.
        ''' </summary>
        Protected Overridable Function GetAssociatedTransferObjects() As List(Of ITransferObject) Implements ITransferObject.GetAssociatedTransferObjects
            Return AssociatedTransferObjects
        End Function

        Protected Overridable Sub SetNewTargetObjectToTransfer(ByVal aTransferObject As Object) Implements ITransferObject.SetNewTargetObjectToTransfer
            ' DirectCast throws InvalidCastException when the argument is not a
            ' GenericTransferObject of the same T. The entity reference is shared between the two
            ' transfer objects.
            NewTargetObjectToTransfer = DirectCast(aTransferObject, GenericTransferObject(Of T)).NewTargetObjectToTransfer
        End Sub

        Protected Overridable Sub TransferAssociations() Implements ITransferObject.TransferAssociations
        End Sub

        Protected Overridable Sub TransferRelatedData() Implements ITransferObject.TransferRelatedData
        End Sub
#End Region

#Region "Transfer language entities"

        Protected Overridable Property LanguageEntityTransferer As ILanguageEntityTransferer
        Protected Overridable Property StatusModifierApi As IStatusModifierApi

        ''' <summary>
        ''' Language entities are handed wholesale to the injected transferer, so these three
        ''' helpers need LanguageEntityTransferer to be set, which the parameterless constructor
        ''' does not do.
        ''' </summary>
        Protected Sub TransferLanguageEntities(ByVal aSourceParent As IHasLanguageEntity, ByVal aDestinationParent As IHasLanguageEntity)
            Me.LanguageEntityTransferer.TransferLanguageEntities(aSourceParent, aDestinationParent)
        End Sub

        Protected Sub UpdateLanguageEntities(ByVal aSourceParent As IHasLanguageEntity, ByVal aDestinationParent As IHasLanguageEntity)
            Me.LanguageEntityTransferer.UpdateLanguageEntities(aSourceParent, aDestinationParent)
        End Sub

        Protected Sub DeleteLanguageEntities(ByVal aDestinationParent As IHasLanguageEntity)
            Me.LanguageEntityTransferer.DeleteLanguageEntities(aDestinationParent)
        End Sub


#End Region

#Region "Run After/Overrides"

        Protected Overridable Sub AfterObjectIsCreated(ByVal aDestinationObject As T)

        End Sub

        Protected Overridable Sub AfterObjectIsUpdated(ByVal aDestinationObject As T)

        End Sub

        Protected Overridable Sub SetPropertiesOnCopiedTargetObject(ByVal aDestinationObject As T)

        End Sub

#End Region

        Protected Overridable Property SourceSyncObjectDTO As SyncObjectDTO Implements ITransferObject.SourceSyncObjectDTO
        Protected Overridable Property SourceUnitOfWork As IUnitOfWork
        Protected Overridable Property TargetUnitOfWork As IUnitOfWork
        Protected Overridable Property SyncCommon As ISyncCommon
        Protected Property AssociatedTransferObjects As List(Of ITransferObject)
        Protected Property EventDetails As CustomKeyValuePair(Of String, Object)()

        ''' <summary>
        ''' Turns access-right rows into pairs keyed by the profile description or user name from
        ''' the source database, each holding the right and its type. A nonzero UP wins over US, so
        ''' UP 5 with US 7 yields only a profile entry. Rows with both values zero, or whose name
        ''' lookup returns null or empty, add nothing.
        ''' </summary>
        Protected Function GetAccessRightsFromList(ByVal aAccessRights As IQueryable(Of IAccessRightEntity)) As List(Of CustomKeyValuePair(Of String, Object))
            Dim userProfileDescription As String = Nothing
            Dim userName As String = Nothing

            Dim returnList = New List(Of CustomKeyValuePair(Of String, Object))

            ' Enumerating the IQueryable runs the query, and SyncCommon is called once per row
            ' against the source unit of work.
            For Each accessRight In aAccessRights
                If accessRight.UP <> 0 Then
                    userProfileDescription = Me.SyncCommon.GetUserProfileDescription(Me.SourceUnitOfWork, accessRight.UP)

                    If Not String.IsNullOrEmpty(userProfileDescription) Then
                        Dim entityAccessRight = New EntityAccessRightDTO With {
                                    .AccessRight = accessRight.AccessRight,
                                    .AccessRightType = AccessRightType.UserProfile
                                }
                        returnList.Add(New CustomKeyValuePair(Of String, Object)(userProfileDescription, entityAccessRight))
                    End If

                ElseIf accessRight.US <> 0 Then
                    userName = Me.SyncCommon.GetUserName(Me.SourceUnitOfWork, accessRight.US)

                    If Not String.IsNullOrEmpty(userName) Then
                        Dim entityAccessRight = New EntityAccessRightDTO With {
                                    .AccessRight = accessRight.AccessRight,
                                    .AccessRightType = AccessRightType.User
                                }
                        returnList.Add(New CustomKeyValuePair(Of String, Object)(userName, entityAccessRight))
                    End If
                End If

            Next

            Return returnList
        End Function

#Region "Transfer"

        ''' <summary>
        ''' Needs the source row to exist, because the create path copies it; CheckTransferability
        ''' is the method that throws when it is missing.
        ''' </summary>
        Public Overridable Sub Transfer(ByVal aSyncExecutor As RndvUs, ByVal aSourceDBName As String, ByVal aTargetDBName As String) Implements ITransferObject.Transfer

            If Me.ObjectFromTargetDB Is Nothing Then
                ' Order matters here: copy first, then let SetPropertiesOnCopiedTargetObject
                ' assign keys such as a new sequence value, and only then call Create, so those
                ' keys are in place when the repository receives the row.
                Me.NewTargetObjectToTransfer = Me.GetSourceObjectShallowCopy()
                Me.SetPropertiesOnCopiedTargetObject(Me.NewTargetObjectToTransfer)
                Logger.Instance.Info(String.Format("{0} does not exist in the target database, it is going to be created.", Me.SourceSyncObjectDTO.GetIdentityInformation()))

                Me.TargetObjectRepository.Create(Me.NewTargetObjectToTransfer)

                Me.AfterObjectIsCreated(Me.NewTargetObjectToTransfer)
            Else
                ' The already loaded target row itself is handed to Update and then to
                ' AfterObjectIsUpdated, the hook where a subclass can change it.
                Me.NewTargetObjectToTransfer = Me.ObjectFromTargetDB
                Logger.Instance.Info(String.Format("{0} exists in the target database, it is going to be updated.", Me.SourceSyncObjectDTO.GetIdentityInformation()))
                Me.TargetObjectRepository.Update(Me.NewTargetObjectToTransfer)

                Me.AfterObjectIsUpdated(Me.NewTargetObjectToTransfer)
            End If
        End Sub

        ''' <summary>
        ''' A missing row on either side counts as must-transfer without calling CheckIfModified, so
        ''' a new target object is always scheduled. A missing source also gives True here, since
        ''' only CheckTransferability rejects it.
        ''' </summary>
        Public Overridable Function CheckIfMustBeTransfered() As Boolean Implements ITransferObject.CheckIfMustBeTransfered
            If Me.ObjectFromSourceDB Is Nothing OrElse Me.ObjectFromTargetDB Is Nothing Then
                Return True
            End If

            If Me.NewTargetObjectToTransfer Is Nothing Then
                Me.NewTargetObjectToTransfer = Me.ObjectFromTargetDB
            End If

            Dim modified As Boolean = Me.CheckIfModified()
            If Not modified Then
                Logger.Instance.Info(String.Format("Skipped synchronization of {0}. No changes were detected.", Me.SourceSyncObjectDTO.GetIdentityInformation()))
            End If
            Return modified
        End Function

        Public Overridable Sub CheckTransferability() Implements ITransferObject.CheckTransferability
            ' Database compatibility is checked before the source row is looked up.
            Me.SyncCommon.CheckDatabasesCompatibility(Me.SourceUnitOfWork, Me.TargetUnitOfWork)

            If Me.ObjectFromSourceDB Is Nothing Then
                Logger.Instance.ErrorFormat("{0} not found.", Me.SourceSyncObjectDTO.GetIdentityInformation())
                Throw New SynchronizationException("{0} not found.", Me.SourceSyncObjectDTO.GetIdentityInformation())
            End If
        End Sub

        ''' <summary>
        ''' The repository that Transfer sends Create and Update to. Subclasses choose it, and it
        ''' can differ from the GetRepository(Of T) used for reading.
        ''' </summary>
        Protected MustOverride ReadOnly Property TargetObjectRepository As IRepository(Of T)

#End Region
    End Class
End Namespace
