Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.EventManager.LifecycleManagement

Namespace DomainModel

    ''' <summary>
    ''' Represents a input data from which configured analysis is executed.
    ''' </summary>
    Public Class Parameter
        Inherits GenericDomainObject(Of RndvScPa)

        ''' <summary>
        ''' Internal collection of methods which are configured for this parameter
        ''' </summary>
        Private mMethods As List(Of Method)

        ''' <summary>
        ''' Called by DomainModel from DAL.
        ''' </summary>
        ''' <param name="aSession">DB Session</param>
        ''' <param name="aParameter">DB object which acts as a DB wrapper.</param>
        Public Sub New(aSession As ISession(Of RnDConnection), aParameter As RndvScPa)
            MyBase.New(aSession, aParameter)
        End Sub

        ''' <summary>
        ''' Represents a collection of methods which are configured for this sample parameter
        ''' </summary>
        Public ReadOnly Property Methods As List(Of Method)
            Get
                ' The list is built on first read and then reused, so every caller shares the same
                ' list instance.
                If mMethods Is Nothing Then
                    ' The navigation collection is copied and wrapped only once, so the cached
                    ' list misses later additions or removals on the entity, and items added to
                    ' this list are not written back to it.
                    mMethods = Me.Entity.RndvScMes.ToList().Select(Function(aScMe) New Method(Me.Session, aScMe)).ToList()
                End If
                Return mMethods
            End Get
        End Property

        ''' <summary>
        ''' Internal parameter group to whitch this parameter is connected
        ''' </summary>
        Private mParameterGroup As ParameterGroup

        ''' <summary>
        ''' Represents an parameter group to whitch this parameter is connected.
        ''' </summary>
        Public ReadOnly Property ParameterGroup As ParameterGroup
            Get
                If mParameterGroup Is Nothing Then
                    ' This wraps whatever the entity currently references, including Nothing, and
                    ' caches that wrapper even if the entity is later linked to another group.
                    mParameterGroup = New ParameterGroup(Me.Session, Me.Entity.RndvScPg)
                End If
                Return mParameterGroup
            End Get
        End Property

        ''' <summary>
        ''' Event handler when status of the Entity is changed
        ''' Insert a proper event.
        ''' </summary>
        ''' <param name="aSender">The entity whose status is changed</param>
        ''' <param name="aEventArgs">Values of start and current status</param>
        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
            ' The change marker is set before the event is created, so the entity already carries
            ' it when it is passed to EventFactory.Create.
            Utils.Utils.SetWhatProperty(Me.Entity, What.ParameterDataChanged.GetDescription())
            ' The ParameterInserted event is recorded for every status change, whatever the start
            ' and current status in aEventArgs are.
            Me.Session.EventTree.Insert(Me.Session, EventFactory.Create(Me.Entity, EventType.ParameterInserted, Configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub
    End Class

    ''' <summary>
    ''' Represents a analysis method in which are data from parameters measured in a laboratory.
    ''' </summary>
    Public Class Method
        Inherits GenericDomainObject(Of RndvScMe)

        ''' <summary>
        ''' Called by DomainModel from DAL.
        ''' </summary>
        ''' <param name="aSession">DB Session</param>
        ''' <param name="aMethod">DB object which acts as a DB wrapper.</param>
        Public Sub New(aSession As ISession(Of RnDConnection), aMethod As RndvScMe)
            MyBase.New(aSession, aMethod)
        End Sub

        ''' <summary>
        ''' Internal variable as a cache
        ''' </summary>
        Private mParameter As Parameter

        ''' <summary>
        ''' Represents analysis parameter which is measured by this method.
        ''' </summary>
        Public ReadOnly Property Parameter As Parameter
            Get
                If mParameter Is Nothing Then
                    ' This creates a new Parameter wrapper instead of reusing the one whose
                    ' Methods list holds this method, so its cached Methods and ParameterGroup are
                    ' separate from the owner's.
                    mParameter = New Parameter(Me.Session, Me.Entity.RndvScPa)
                End If
                Return mParameter
            End Get
        End Property

        ''' <summary>
        ''' Event handler when status of the Entity is changed
        ''' Insert a proper event.
        ''' </summary>
        ''' <param name="aSender">The entity whose status is changed</param>
        ''' <param name="aEventArgs">Values of start and current status</param>
        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(Me.Entity, What.ParameterDataChanged.GetDescription())
            ' Method changes use the same parameter-data marker, and only the event type tells
            ' them apart from parameter changes.
            Me.Session.EventTree.Insert(Me.Session, EventFactory.Create(Me.Entity, EventType.MethodInserted, Configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub
    End Class

    ''' <summary>
    ''' Represents a group in which parameters  are connected
    ''' </summary>
    Public Class ParameterGroup
        Inherits GenericDomainObject(Of RndvScPg)

        ''' <summary>
        ''' cached collection of parameters
        ''' </summary>
        Private mParameters As List(Of Parameter)

        ''' <summary>
        ''' Called by DomainModel from DAL.
        ''' </summary>
        ''' <param name="aSession">DB Session</param>
        ''' <param name="aSampleParameterGroup">Parameter group which is necessary to expose in the Domain Model</param>
        Public Sub New(aSession As ISession(Of RnDConnection), aSampleParameterGroup As RndvScPg)
            MyBase.New(aSession, aSampleParameterGroup)
        End Sub

        ''' <summary>
        ''' All parameters in this group
        ''' </summary>
        Public ReadOnly Property Parameters As List(Of Parameter)
            Get
                If mParameters Is Nothing Then
                    ' This follows the same snapshot rule as Parameter.Methods; each parameter
                    ' gets a new wrapper, distinct from any other wrapper made for the same
                    ' entity.
                    mParameters = Me.Entity.RndvScPa.ToList().Select(Function(aScPa) New Parameter(Me.Session, aScPa)).ToList()
                End If
                Return mParameters
            End Get
        End Property

        ''' <summary>
        ''' Cached value of the sample of which this parameters group belongs.
        ''' </summary>
        Private mSample As Sample

        ''' <summary>
        ''' Sample to which this parameter group is connected.
        ''' </summary>
        Public ReadOnly Property Sample As Sample
            Get
                If mSample Is Nothing Then
                    ' The entity's sample reference is wrapped once, so later changes to that
                    ' reference are not seen through this property.
                    mSample = New Sample(Me.Session, Me.Entity.RndvSc)
                End If
                Return mSample
            End Get
        End Property

        ''' <summary>
        ''' Event handler when status of the Entity is changed
        ''' Insert a proper event.
        ''' </summary>
        ''' <param name="aSender">The entity whose status is changed</param>
        ''' <param name="aEventArgs">Values of start and current status</param>
        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(Me.Entity, What.ParameterDataChanged.GetDescription())
            ' Group changes also use the parameter-data marker, and SampleParameterGroupInserted
            ' identifies where the change came from.
            Me.Session.EventTree.Insert(Me.Session, EventFactory.Create(Me.Entity, EventType.SampleParameterGroupInserted, Configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub
    End Class

    ''' <summary>
    ''' Represents information fields definition.
    ''' </summary>
    Public Class InfoFieldDefinition
        Inherits GenericDomainObject(Of RndvIe)

        ''' <summary>
        ''' Called by DomainModel from DAL.
        ''' </summary>
        ''' <param name="aSession">DB Session</param>
        ''' <param name="aInfoFieldDefinition">Information field definition which is necessary to expose in the Domain Model</param>
        Public Sub New(aSession As ISession(Of RnDConnection), aInfoFieldDefinition As RndvIe)
            MyBase.New(aSession, aInfoFieldDefinition)
        End Sub

        ''' <summary>
        ''' Event handler when status of the Entity is changed
        ''' Insert a proper event.
        ''' </summary>
        ''' <param name="aSender">The entity whose status is changed</param>
        ''' <param name="aEventArgs">Values of start and current status</param>
        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(Me.Entity, What.ParameterDataChanged.GetDescription())
            ' The event is recorded on every status change, whichever status was reached.
            Me.Session.EventTree.Insert(Me.Session, EventFactory.Create(Me.Entity, EventType.InfoFieldDefinitionInserted, Configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub
    End Class

End Namespace
