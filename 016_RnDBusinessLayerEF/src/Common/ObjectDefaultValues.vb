' Loads the defaults that apply to a new object of a given type, once, while the instance is being
' built. The constructor stores the type and calls Init. Init reads the type's cached record
' through the session, copies its default life cycle and history flag, and, when a life cycle is
' present, asks the cache for that life cycle's current version. Every exposed value has a private
' setter, so the values stay as Init left them for the life of the instance.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports System.Data.Entity.Core

Namespace Common
    Public Class ObjectDefaultValues
        Inherits SessionObject
        ''' <summary>
        '''   is used to synchronize the access
        ''' </summary>
        Private Shared sSyncObject As Object = New Object()

        Private mLogHistory As NullableBool
        Private mLifeCycle As Nullable(Of Decimal)
        Private mLifCycleVersion As Nullable(Of Decimal)
        Private mStatus As Nullable(Of Decimal)
        Private mActive As NullableBool
        Private mAllowModify As AllowModify

        ''' <summary>
        ''' The setter is public, but changing ObjectType later does not reload any defaults,
        ''' because Init runs only from the constructor.
        ''' </summary>
        Public Property ObjectType As ObjectType

        Public Sub New(aSession As ISession(Of RnDConnection), aObjectType As ObjectType)
            MyBase.New(aSession)
            ObjectType = aObjectType
            ' Init can throw, so a failed lookup means no instance is created at all.
            Init(aObjectType)
        End Sub

        ''' <summary>
        ''' Fails with ObjectNotFoundException when the cache has no record for the type. Fails with
        ''' BusinessException(NoLC) when a default life cycle is set but its current version comes
        ''' back as 0.
        ''' </summary>
        Private Sub Init(aObjectType As ObjectType)
            Dim lRndvObjects As RndvObjects = Session.Cache.GetRndvObjects(aObjectType, Session.Context)
            If lRndvObjects Is Nothing Then
                Throw New ObjectNotFoundException(String.Format(GetTranslatedException("ObjectNotFound"), aObjectType))
            End If
            LifeCycle = lRndvObjects.DEF_LC
            LogHistory = lRndvObjects.LOG_HS
            ' The version is looked up only when a default life cycle exists; otherwise
            ' LifeCycleVersion stays Nothing. For example, DEF_LC = 5 with a current version of 2
            ' sets LifeCycleVersion to 2.
            If LifeCycle.HasValue Then
                Dim lLifeCycleVersion As Decimal = Session.Cache.GetCurrentLifeCycleVersion(LifeCycle, Session.Context)
                If lLifeCycleVersion = 0 Then
                    Throw New BusinessException(BusinessError.NoLC)
                Else
                    LifeCycleVersion = lLifeCycleVersion
                End If
            End If
            ' These three are fixed starting values and are not read from the cached record, so
            ' they are the same for every object type.
            Status = 1000000
            AllowModify = AllowModify.YES
            Active = NullableBool.FALSE
        End Sub

        Public Property LogHistory As NullableBool
            Get
                Return mLogHistory
            End Get
            Private Set(value As NullableBool)
                mLogHistory = value
            End Set
        End Property

        Public Property LifeCycle As Nullable(Of Decimal)
            Get
                Return mLifeCycle
            End Get
            Private Set(value As Nullable(Of Decimal))
                mLifeCycle = value
            End Set
        End Property

        Public Property LifeCycleVersion As Nullable(Of Decimal)
            Get
                Return mLifCycleVersion
            End Get
            Private Set(value As Nullable(Of Decimal))
                mLifCycleVersion = value
            End Set
        End Property

        Public Property Status As Nullable(Of Decimal)
            Get
                Return mStatus
            End Get
            Private Set(value As Nullable(Of Decimal))
                mStatus = value
            End Set
        End Property

        Public Property Active As NullableBool
            Get
                Return mActive
            End Get
            Private Set(value As NullableBool)
                mActive = value
            End Set
        End Property

        Public Property AllowModify As AllowModify
            Get
                Return mAllowModify
            End Get
            Private Set(value As AllowModify)
                mAllowModify = value
            End Set
        End Property

    End Class
End Namespace
