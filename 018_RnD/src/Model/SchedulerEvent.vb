' Exposes a stored scheduler event as a read-only ISchedulerEvent, reading each property straight
' from its DTO. Only InfoCards does more work. On first access it loads the event's cards through
' the API when the DTO carries none, and puts them in both the current and initial DTO. It then
' wraps them once and caches the wrappers. PropagateAPI later pushes a replacement API into those
' cached wrappers.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model
    Public Class SchedulerEvent
        Inherits CustomizationObject(Of SchedulerEventFullDTO, Model.EF.RndvSchEv)
        Implements ISchedulerEvent

#Region "Constructors"
        Friend Sub New()

        End Sub

        Public Sub New(ByVal aDto As SchedulerEventFullDTO, ByVal aApi As API.IAPI)
            MyBase.New(aDto, aApi)
        End Sub
#End Region

        Public ReadOnly Property ID As System.Nullable(Of Decimal) Implements ISchedulerEvent.ID
            Get
                Return InternalDTO.ID
            End Get
        End Property

        Public ReadOnly Property Title As String Implements ISchedulerEvent.Title
            Get
                Return InternalDTO.Title
            End Get
        End Property

        Public ReadOnly Property CreatedBy As Decimal? Implements ISchedulerEvent.CreatedBy
            Get
                Return InternalDTO.CreatedBy
            End Get
        End Property

        Public ReadOnly Property LifeCycleVersion As Decimal? Implements ISchedulerEvent.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property

        Public ReadOnly Property LifeCycle As Decimal? Implements ISchedulerEvent.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property AllowModify As AllowModify Implements ISchedulerEvent.AllowModify
            Get
                Return InternalDTO.AllowModify
            End Get
        End Property


        Public ReadOnly Property IsActive As NullableBool Implements ISchedulerEvent.IsActive
            Get
                Return InternalDTO.Active
            End Get
        End Property

        Public ReadOnly Property Status As System.Nullable(Of Decimal) Implements ISchedulerEvent.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        Dim mInfoCards As IReadOnlyCollection(Of IInfoCard) = Nothing
        Public ReadOnly Property InfoCards As System.Collections.Generic.IReadOnlyCollection(Of IInfoCard) Implements ISchedulerEvent.InfoCards
            Get
                ' The cache is filled once, so later changes to InternalDTO.InfoCards do not show
                ' up in this collection.
                If mInfoCards Is Nothing Then
                    ' A null or empty DTO list triggers a fetch by the event ID. An event that has
                    ' no cards still gets one fetch, and its empty result is then wrapped and
                    ' cached.
                    If InternalDTO.InfoCards Is Nothing OrElse Not InternalDTO.InfoCards.Any Then
                        Dim lToAdd = InstanceAPI.BusinessObjectFactory.SchedulerEventInfoCard.GetAll(InternalDTO.ID).ToList
                        InternalDTO.InfoCards = lToAdd
                        ' A deep copy goes into the initial snapshot, so the loaded cards form the
                        ' tracked starting state. Later edits to the live list do not reach the
                        ' snapshot.
                        InitialInternalDTO.InfoCards = Me.GetDeepCopy(lToAdd)
                    End If
                    ' A scheduler event's cards have no card-attribute table of their own: their
                    ' attributes are typed as the attribute definitions (RndvAu).
                    mInfoCards = Rnd.Utilities.WrapperConverter.GetInfoCards(Of Model.EF.RndvSchEvIc, Model.EF.RndvAu, Model.EF.RndvSchEvIi)(InternalDTO.InfoCards, Me.API, Me)
                End If

                Return mInfoCards
            End Get
        End Property

        Friend Overrides Sub CommitChanges()

        End Sub

        Protected Overrides Sub PropagateAPI(aApi As API.IAPI)
            ' Only wrappers already built are updated. If InfoCards has not been read yet, its
            ' wrappers are built later with Me.API instead.
            If mInfoCards IsNot Nothing Then
                For Each ic In mInfoCards
                    ic.SetAPIInstance(aApi)
                Next
            End If
        End Sub
    End Class
End Namespace
