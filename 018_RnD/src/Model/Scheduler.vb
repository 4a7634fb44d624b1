' Wraps a scheduler DTO as a read-only customization object, exposing its header fields straight
' from the internal DTO. The public constructor passes the DTO and API to the base. The Friend
' parameterless constructor passes nothing, so such an instance depends entirely on what the base
' class sets up for InternalDTO. CommitChanges is a no-op, so changes are never persisted through
' this class.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.ModelBase
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF
Imports RnD.Services.Logging

Namespace Model
	''' <summary>
	'''  @ModelCode
	'''     <Autogenerate>
	'''         <DTO>SchedulerFullDTO</DTO>
	'''         <DBObject>RndvSch</DBObject>
	'''      </Autogenerate>
	''' </summary>
	Public Class Scheduler
		Inherits CustomizationObject(Of SchedulerFullDTO, RndvSch)
		Implements IScheduler


		''' <summary>
		''' Calls the base parameterless constructor implicitly; no DTO or API is supplied here.
		''' </summary>
		Friend Sub New()

		End Sub

		Public Sub New(ByVal aDto As SchedulerFullDTO, ByVal aApi As IAPI)
            MyBase.New(aDto, aApi)
        End Sub

        Friend Overrides Sub CommitChanges()
            'Nothing to commit since there is no attached entity
            Return
        End Sub

        ''' @copydocEx RnD.BusinessLayer.Interfaces.Model.SchedulerHeaderDTO.Id
        Public ReadOnly Property ID As Decimal? Implements IScheduler.ID
            Get
                Return InternalDTO.ID
            End Get
        End Property

        ''' @copydocEx RnD.BusinessLayer.Interfaces.Model.SchedulerHeaderDTO.AllowModify
        Public ReadOnly Property AllowModify As AllowModify Implements IScheduler.AllowModify
            Get
                ' Read directly from the DTO field, whereas Enquiry uses the status-derived
                ' StatusAllowModify.
                Return InternalDTO.AllowModify
            End Get
        End Property

        ''' @copydocEx RnD.BusinessLayer.Interfaces.Model.SchedulerHeaderDTO.IsActive
        Public ReadOnly Property IsActive As NullableBool Implements IScheduler.IsActive
            Get
                ' Maps the DTO field Active to the interface name IsActive.
                Return InternalDTO.Active
            End Get
        End Property

        ''' @copydocEx RnD.BusinessLayer.Interfaces.Model.SchedulerHeaderDTO.Status
        Public ReadOnly Property Status As Decimal? Implements IScheduler.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        ''' @copydocEx RnD.BusinessLayer.Interfaces.Model.SchedulerHeaderDTO.LifeCycleID
        Public ReadOnly Property LifeCycle As Decimal? Implements IScheduler.LifeCycle
            Get
                ' Together with LifeCycleVersion, this identifies the lifecycle version the
                ' scheduler follows; both are nullable and returned unchanged.
                Return InternalDTO.LifeCycle
            End Get
        End Property

        ''' @copydocEx RnD.BusinessLayer.Interfaces.Model.SchedulerHeaderDTO.LifeCycleVersion
        Public ReadOnly Property LifeCycleVersion As Decimal? Implements IScheduler.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property

    End Class

End Namespace
