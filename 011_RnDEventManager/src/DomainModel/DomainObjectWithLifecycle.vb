' Shared base for domain objects whose entity carries a lifecycle status. The constructor wraps
' the entity in EntityWithLifecycle, keeps the unwrapped entity and subscribes the subclass's
' OnStatusChanged to the wrapper's StatusChanged event, so each concrete type only decides what to
' do on a status change. Status and lifecycle records are looked up on demand through the session
' context from the entity's SS, LC and LC_VERSION values. An EventFactory is created on first use
' for subclasses to build events. GenericDomainObject adds a typed Entity that returns the
' unwrapped entity as its concrete type.
Imports System.Messaging
Imports System.Transactions
Imports RnD.EventManager.LifecycleManagement
Imports Newtonsoft.Json
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.EventManager.Utils
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF
Imports System.ServiceModel
Imports RnD.EventManager.Configuration
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Messages.Interfaces
Imports RnD.EventManager.Utils.Formatters
Imports RnD.EventManager.Interfaces
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF.Utilities
Imports System.Data.Entity
Imports RnD.Logger

Namespace DomainModel

    Public MustInherit Class DomainObjectWithLifecycle
        Inherits SessionObject

        ''' <summary>
        ''' Wrapper that raises StatusChanged; the base Entity property returns it rather than the
        ''' raw entity.
        ''' </summary>
        Private ReadOnly mEntity As EntityWithLifecycle
        Private mEventFactory As EventFactory
        Private ReadOnly mOriginalEntity As Object

        ''' <summary>
        ''' Runs when the wrapper raises StatusChanged; subclasses use it to record and queue their
        ''' event.
        ''' </summary>
        Protected MustOverride Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)

        Protected Sub New(aSession As ISession(Of RnDConnection), aEntity As IEntityWithLifecycle)
            MyBase.New(aSession)
            ' The handler is attached here, before the status default below, and stays attached
            ' for the object's lifetime.
            mEntity = New EntityWithLifecycle(aEntity)
            mOriginalEntity = aEntity
            AddHandler mEntity.StatusChanged, AddressOf OnStatusChanged

            ' An entity with no status gets the initial status; this writes straight to the passed
            ' entity, not through the wrapper.
            If Not aEntity.SS.HasValue Then
                aEntity.SS = RnD.Common.Constant.DBConstants.INITIAL_STATUS
            End If
        End Sub

        ReadOnly Property OriginalEntity As Object
            Get
                Return mOriginalEntity
            End Get
        End Property

        ReadOnly Property Entity() As IEntityWithLifecycle
            Get
                Return mEntity
            End Get
        End Property

        Public ReadOnly Property Status As RndvSs
            Get
                ' Without a status value there is nothing to look up, so Nothing is returned
                ' instead of calling FindFast.
                If Not mEntity.SS.HasValue Then
                    Return Nothing
                End If
                Return Session.Context.RndvSs.FindFast(Session.Context, mEntity.SS)
            End Get
        End Property

        ReadOnly Property Lifecycle As RndvLc
            Get
                ' The lifecycle is identified by both LC and LC_VERSION, so the same LC with
                ' another version is a different record.
                Dim foundLifecycle = Session.Context.RndvLc.FindFast(Session.Context, mEntity.LC,
                                                                mEntity.LC_VERSION)

                ' A missing lifecycle is an error, unlike a missing status, which simply yields
                ' Nothing.
                If foundLifecycle Is Nothing Then
                    Throw New EventManagerException(
                        $"The lifecycle is not available: {mEntity.LC}[{mEntity.LC_VERSION}], DomainObject ObjectType: {mEntity.GetType().Name}")
                End If
                Return foundLifecycle
            End Get
        End Property

        Public ReadOnly Property EventFactory As EventFactory
            Get
                ' Built once per domain object and reused by every later call.
                If mEventFactory Is Nothing Then
                    mEventFactory = New EventFactory(Session)
                End If

                Return mEventFactory
            End Get
        End Property

        Public Overrides Function ToString() As String

            ' Gives the entity type name and its primary key as JSON, each in square brackets.
            Return $"[{mEntity.InternalEntity.GetType().Name}] [{JsonConvert.SerializeObject(mEntity.InternalEntity.GetPrimaryKey())}]"

        End Function
    End Class

    Public MustInherit Class GenericDomainObject(Of T As IEntityWithLifecycle)
        Inherits DomainObjectWithLifecycle

        Sub New(aSession As ISession(Of RnDConnection), aEntity As IEntityWithLifecycle)
            MyBase.New(aSession, aEntity)
        End Sub

        ''' <summary>
        ''' Shadows the base Entity so subclasses get the raw entity typed as T, with its navigation
        ''' members, instead of the wrapper.
        ''' </summary>
        Public Shadows ReadOnly Property Entity As T
            Get

                ' The base property returns the EntityWithLifecycle wrapper, so its InternalEntity
                ' is unwrapped and cast to T.
                Dim lifecycleEntity = TryCast(MyBase.Entity, EntityWithLifecycle)
                If lifecycleEntity IsNot Nothing Then
                    Return CType(lifecycleEntity.InternalEntity, T)
                End If
                Return CType(MyBase.Entity, T)
            End Get
        End Property
    End Class

End Namespace
