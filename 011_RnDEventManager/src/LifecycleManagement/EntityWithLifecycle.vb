' Wraps another IEntityWithLifecycle, and each property declared here reads from or writes
' straight through to that wrapped entity. Only the SS setter adds behaviour: it captures the old
' status, stores the new one, then raises StatusChanged carrying both. Listeners therefore learn
' of every status write made through the wrapper. Writes made directly on the entity returned by
' InternalEntity bypass the event.
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace LifecycleManagement
Public Class EntityWithLifecycle
    Inherits BaseEntity
    Implements IEntityWithLifecycle

    Private ReadOnly mEntity As IEntityWithLifecycle
    Public Sub New(aEntity As IEntityWithLifecycle)
        mEntity = aEntity
    End Sub

    Public Property ACTIVE As Common.Enums.NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return mEntity.ACTIVE
        End Get
        Set(value As Common.Enums.NullableBool)
            mEntity.ACTIVE = value
        End Set
    End Property

    Public Property ALLOW_MODIFY As Common.Enums.AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return mEntity.ALLOW_MODIFY
        End Get
        Set(value As Common.Enums.AllowModify)
            mEntity.ALLOW_MODIFY = value
        End Set
    End Property

    Public Property LC As System.Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
        Get
            Return mEntity.LC
        End Get
        Set(value As System.Nullable(Of Decimal))
            mEntity.LC = value
        End Set
    End Property

    Public Property LC_VERSION As System.Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
        Get
            Return mEntity.LC_VERSION
        End Get
        Set(value As System.Nullable(Of Decimal))
            mEntity.LC_VERSION = value
        End Set
    End Property

    Public Property SS As System.Nullable(Of Decimal) Implements IEntityWithLifecycle.SS
        Get
            Return mEntity.SS
        End Get
        Set(value As System.Nullable(Of Decimal))
            ' The old value is read before the write so the event can report it as the previous
            ' status.
            Dim lvPreviousStatus As Decimal? = mEntity.SS
            mEntity.SS = value

            ' Raised on every assignment, including one that sets the same status again.
            RaiseEvent StatusChanged(Me, New EntityStatusChangedEventArgs(lvPreviousStatus, value))
        End Set
    End Property

    Public Event StatusChanged(aSender As Object, aEventArg As EntityStatusChangedEventArgs)

    Public ReadOnly Property InternalEntity As IEntityWithLifecycle
        Get
            Return mEntity
        End Get
    End Property

    Public ReadOnly Property LifeCycleEvaluationPath As List(Of System.Nullable(Of Decimal)) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            Return mEntity.LifeCycleEvaluationPath
        End Get
    End Property
End Class
End Namespace
