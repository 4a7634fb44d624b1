' Base class for wrappers around a DTO. The constructor keeps the live DTO and a deep clone of it
' as the initial snapshot, which UpdateCopy can later replace. Subclass setters call
' NotifyPropertyChanged, which runs CommitChanges unless the factory session disables saving.
' SetAPIInstance swaps the API the wrapper talks to and passes the new instance on to subclasses.
' Every copy first walks nested enumerables to evaluate them, then clones through DeepCloner with
' special-copy handling.
#Region "Imports"
Imports RnD.Common.Interfaces
Imports RnD.API
Imports Force.DeepCloner

#End Region

Namespace Model

    Public MustInherit Class BaseCustomisationObject(Of TType As {IBaseDTO})
        Inherits BaseCustomisationObject
        Implements ICustomizationObject
        Implements BaseTypes.IHasAPI
        Implements IBaseCustomizationObject

        Private mApi As API.IAPI

        Protected Sub New()

        End Sub

        Public Sub New(aDTO As TType, api As API.IAPI)
            MyBase.New()
            Me.InternalDTO = aDTO
            ' The snapshot is taken before any edit, so comparing InternalDTO with
            ' InitialInternalDTO shows what changed since construction or the last UpdateCopy.
            Me.InitialInternalDTO = GetCopy(aDTO)
            mApi = api
        End Sub

        Friend Sub NotifyPropertyChanged()
            ' With saving disabled, changes stay only in the DTO and are not committed.
            If InstanceAPI.BusinessObjectFactory.GenericFactorySession.SaveChangesDisabled = True Then
                Return
            End If
            CommitChanges()
        End Sub

        ''' <summary>
        ''' Saves the wrapper's changes. This is a no-op here; wrappers that are saved override it.
        ''' </summary>
        Friend Overridable Sub CommitChanges()
        End Sub

        Friend Property InternalDTO As TType

        Friend Property InitialInternalDTO As TType

        Private ReadOnly Property InitialInternalDTO_ As IBaseDTO Implements IBaseCustomizationObject.InitialInternalDTO
            Get
                Return InitialInternalDTO

            End Get
        End Property

        Private ReadOnly Property InternalDTO_ As IBaseDTO Implements IBaseCustomizationObject.InternalDTO
            Get
                Return InternalDTO

            End Get
        End Property

        Friend ReadOnly Property API As API.IAPI Implements BaseTypes.IHasAPI.API
            Get
                Return mApi
            End Get
        End Property

        Friend ReadOnly Property Context As EF.RnDConnection
            Get
                Return InstanceAPI.BusinessObjectFactory.GenericFactorySession.Context
            End Get
        End Property

        Friend ReadOnly Property InstanceAPI As API.API
            Get
                ' The cast throws if the API passed in is not an API.API, and Context and
                ' NotifyPropertyChanged both go through it.
                Return DirectCast(mApi, API.API)
            End Get
        End Property

        Protected Function GetDeepCopy(Of T)(aInstance As T) As T

            TryEvaluateNestedTypes(aInstance)
            Return CloneWithSpecialCaseHandling(Of T)(aInstance)

        End Function

        Protected Function GetCopy(aInstance As TType) As TType

            TryEvaluateNestedTypes(aInstance)
            Return CloneWithSpecialCaseHandling(Of TType)(aInstance)

        End Function

        Protected Friend Sub UpdateCopy(aInstance As TType)

            TryEvaluateNestedTypes(aInstance)
            InitialInternalDTO = CloneWithSpecialCaseHandling(Of TType)(aInstance)
        End Sub

        Public Sub SetAPIInstance(aApi As RnD.API.IAPI) Implements BaseTypes.IHasAPI.SetAPIInstance

            ' This is a reference check, so passing the current instance again skips propagation
            ' and cache clearing.
            If mApi IsNot aApi Then
                mApi = aApi
                PropagateAPI(aApi)
                Clearentitycache()
            End If

        End Sub

        Protected Overridable Sub PropagateAPI(aApi As RnD.API.IAPI)

        End Sub

        Private Shared Function CloneWithSpecialCaseHandling(Of T)(aInstance As T) As T


            ' Data returned by ClearDataBeforeCopy is removed before cloning so DeepClone does not
            ' copy it. The same data is then restored into both the original and the clone.
            If TypeOf aInstance Is IHasSpecialCopy Then
                Dim specialcopy = DirectCast(aInstance, IHasSpecialCopy)
                Dim specialdata = specialcopy.ClearDataBeforeCopy()
                Dim copy = aInstance.DeepClone()

                specialcopy.RestoreDataAfterCopy(specialdata)
                DirectCast(copy, IHasSpecialCopy).RestoreDataAfterCopy(specialdata)

                Return copy

            End If

            Return aInstance.DeepClone()

        End Function

        Private Shared Sub TryEvaluateNestedTypes(aInstance As Object)

            ' Enumerables are walked recursively so that each element, at any depth, reaches the
            ' evaluator check below.
            If TypeOf aInstance Is IEnumerable Then

                Dim x = CType(aInstance, IEnumerable)

                For Each i In x.Cast(Of Object)

                    TryEvaluateNestedTypes(i)
                Next

            End If

            If TypeOf aInstance Is IEnumeratorEvaluator Then

                Dim x = DirectCast(aInstance, IEnumeratorEvaluator)
                x.EvaluateNestedTypes()

            End If

        End Sub

        ''' <summary>
        ''' Each closed generic type gets its own logger.
        ''' </summary>
        Protected Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(BaseCustomisationObject(Of TType)))

    End Class

End Namespace
