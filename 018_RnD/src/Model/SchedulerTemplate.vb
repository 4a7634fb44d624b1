Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods

Namespace Model
    ''' <summary>
    ''' Wrapper over a scheduler template. Only Description and Task can be changed, and they are
    ''' saved through the API on commit.
    ''' </summary>
    Public Class SchedulerTemplate
        Inherits CustomizationObject(Of SchedulerTemplateFullDTO, Model.EF.RndvScht)
        Implements ISchedulerTemplate

#Region "Constructors"
        Friend Sub New()

        End Sub

        ''' <summary>
        ''' Both arguments go straight to the base constructor, and nothing is checked or copied
        ''' here.
        ''' </summary>
        Public Sub New(aSchedulerTemplateFullDTO As SchedulerTemplateFullDTO, aApi As API.IAPI)
            MyBase.New(aSchedulerTemplateFullDTO, aApi)
        End Sub
#End Region

        ''' <summary>
        ''' The wrapper itself is handed to the API for saving.
        ''' </summary>
        Friend Overrides Sub CommitChanges()
            ' Description and Task edits exist only in InternalDTO until this call, so the API
            ' receives whatever values they hold at the moment of commit.
            InstanceAPI.SaveSchedulerTemplate(Me)
        End Sub

        ''' <summary>
        ''' This is a plain pass-through with no setter. It is nullable, so callers must handle a
        ''' DTO that carries no ID value.
        ''' </summary>
        Public ReadOnly Property ID As System.Nullable(Of Decimal) Implements ISchedulerTemplate.ID
            Get
                Return InternalDTO.ID
            End Get
        End Property

        ''' <summary>
        ''' This exposes the DTO field ObjectVersion under the name Version. With no setter, it
        ''' changes only when the DTO itself changes.
        ''' </summary>
        Public ReadOnly Property Version As System.Nullable(Of Decimal) Implements ISchedulerTemplate.Version
            Get
                Return InternalDTO.ObjectVersion
            End Get
        End Property

        ''' <summary>
        ''' ShortDescription is read-only here, unlike Description, so edits to the short text
        ''' cannot go through this wrapper.
        ''' </summary>
        Public ReadOnly Property ShortDescription As String Implements ISchedulerTemplate.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        ''' <summary>
        ''' Description is one of the only two writable members, and its setter is one of the only
        ''' two places in this class that raise a change notification.
        ''' </summary>
        Public Property Description As String Implements ISchedulerTemplate.Description
            Get
                Return InternalDTO.Description
            End Get
            Set(ByVal Value As String)
                ' String.Compare is case-sensitive and treats Nothing and an empty string as
                ' different. Either change marks the template as modified, and an equal value
                ' raises no notification.
                If String.Compare(Value, InternalDTO.Description) <> 0 Then
                    InternalDTO.Description = Value
                    ' The notification is raised after the DTO write, so a listener that reads
                    ' Description back sees the new text.
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' EffectiveFrom and EffectiveTill are both nullable and read-only. Nothing here checks how
        ''' the two relate to each other.
        ''' </summary>
        Public ReadOnly Property EffectiveFrom As System.DateTimeOffset? Implements ISchedulerTemplate.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get

        End Property

        Public ReadOnly Property EffectiveTill As System.DateTimeOffset? Implements ISchedulerTemplate.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
        End Property

        ''' <summary>
        ''' Task maps to the DTO field SchedulerTask. Unlike the nullable numbers around it, it is a
        ''' plain Decimal.
        ''' </summary>
        Public Property Task As Decimal Implements ISchedulerTemplate.Task
            Get
                Return InternalDTO.SchedulerTask
            End Get
            Set(ByVal value As Decimal)
                ' The DTO is written and the change announced only when IsEqualTo reports a
                ' difference.
                If Not value.IsEqualTo(InternalDTO.SchedulerTask) Then
                    InternalDTO.SchedulerTask = value
                    ' As with Description, the write comes before the notification, so listeners
                    ' read the updated task.
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' This is the text paired with the numeric LifeCycle key further down, and both come from
        ''' the DTO unchanged.
        ''' </summary>
        Public ReadOnly Property LifeCycleDescription As String Implements ISchedulerTemplate.LifeCycleDescription
            Get
                Return InternalDTO.LifeCycleDescription
            End Get
        End Property

        Public ReadOnly Property StatusDescription As String Implements ISchedulerTemplate.StatusDescription
            Get
                Return InternalDTO.StatusDescription
            End Get
        End Property

        ''' <summary>
        ''' The value is only exposed. Neither setter in this class consults it, so Description and
        ''' Task can be assigned whatever it holds.
        ''' </summary>
        Public ReadOnly Property AllowModify As AllowModify Implements ISchedulerTemplate.AllowModify
            Get
                Return InternalDTO.AllowModify
            End Get
        End Property

        ''' <summary>
        ''' This maps the DTO field Active and returns NullableBool, not Boolean?, so callers
        ''' compare against that type.
        ''' </summary>
        Public ReadOnly Property IsActive As NullableBool Implements ISchedulerTemplate.IsActive
            Get
                Return InternalDTO.Active
            End Get
        End Property

        ''' <summary>
        ''' Status is the numeric key that goes with StatusDescription. It is nullable and read-only
        ''' like the other keys.
        ''' </summary>
        Public ReadOnly Property Status As System.Nullable(Of Decimal) Implements ISchedulerTemplate.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        Public ReadOnly Property LifeCycle As System.Nullable(Of Decimal) Implements ISchedulerTemplate.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        ''' <summary>
        ''' LifeCycleVersion is kept separately from LifeCycle, so the two numbers are read
        ''' independently from the DTO.
        ''' </summary>
        Public ReadOnly Property LifeCycleVersion As System.Nullable(Of Decimal) Implements ISchedulerTemplate.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property


    End Class
End Namespace
