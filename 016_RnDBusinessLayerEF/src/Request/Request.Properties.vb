' Lazily builds the helper and collection objects a Request works with. Each one is constructed
' against this object's Session the first time its property is read, then cached in a private
' field for the life of the instance. Every accessor follows the same steps: test the backing
' field for Nothing, construct on first use, and return the stored reference. Repeated reads
' therefore share one object and any state it holds. Because construction waits for the first
' read, Session must be usable by then rather than when the Request itself is created.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Location
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.Interfaces.Request

Namespace Request

    Partial Class Request
        Inherits Base.BusinessObject
        Implements IRequest


        ''' <summary>
        ''' Backing fields for the lazy accessors below. Each stays Nothing until its property is
        ''' first read, and nothing here resets them, so a helper keeps the Session it was built
        ''' with.
        ''' </summary>
        Private mRequestLocations As LocationLinks
        Private mRequestAccessRights As RequestAccessRights
        Private mSamples As Samples
        Private mDynamicQuery As DynamicQueryHelper
        Private mParameterGroups As SampleParameterGroups
        Private mSampleInfoCards As SampleInfoCards
        Private mAssignmentFrequency As AssignmentFrequency.AssignmentFrequency
        Private mRequestTemplate As RequestTemplate.RequestTemplate
        Private mRequests As Requests
        ''' <summary>
        ''' Declared as the IRequestSpecifications interface, while its accessor fills it with the
        ''' concrete RequestSpecifications class.
        ''' </summary>
        Private mAssignedSpecs As IRequestSpecifications
        Private mHistoryManager As History.HistoryManager
        Private mHistory As History.History

        Private ReadOnly Property Locations As LocationLinks
            Get
                ' A Nothing field marks first use; the LocationLinks built here is returned
                ' unchanged by every later read.
                If mRequestLocations Is Nothing Then
                    mRequestLocations = New LocationLinks(Me.Session)
                End If
                Return mRequestLocations
            End Get
        End Property

        Private ReadOnly Property AccessRights As RequestAccessRights
            Get
                If mRequestAccessRights Is Nothing Then
                    mRequestAccessRights = New RequestAccessRights(Me.Session)
                End If
                Return mRequestAccessRights
            End Get
        End Property

        Private ReadOnly Property Samples As Samples
            Get
                If mSamples Is Nothing Then
                    mSamples = New Samples(Me.Session)
                End If
                Return mSamples
            End Get
        End Property

        Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
            Get
                If mDynamicQuery Is Nothing Then
                    mDynamicQuery = New DynamicQueryHelper(Me.Session)
                End If
                Return mDynamicQuery
            End Get
        End Property

        Private ReadOnly Property ParameterGroups As SampleParameterGroups
            Get
                If mParameterGroups Is Nothing Then
                    mParameterGroups = New SampleParameterGroups(Me.Session)
                End If
                Return mParameterGroups
            End Get
        End Property

        Private ReadOnly Property SampleInfoCards As SampleInfoCards
            Get
                If mSampleInfoCards Is Nothing Then
                    mSampleInfoCards = New SampleInfoCards(Me.Session)
                End If
                Return mSampleInfoCards
            End Get
        End Property

        ''' <summary>
        ''' The type is written as AssignmentFrequency.AssignmentFrequency because the namespace and
        ''' the class share a name, and the property reuses that name as well.
        ''' </summary>
        Private ReadOnly Property AssignmentFrequency As AssignmentFrequency.AssignmentFrequency
            Get
                If mAssignmentFrequency Is Nothing Then
                    mAssignmentFrequency = New AssignmentFrequency.AssignmentFrequency(Me.Session)
                End If
                Return mAssignmentFrequency
            End Get
        End Property

        Private ReadOnly Property RequestTemplate As RequestTemplate.RequestTemplate
            Get
                If mRequestTemplate Is Nothing Then
                    mRequestTemplate = New RequestTemplate.RequestTemplate(Me.Session)
                End If
                Return mRequestTemplate
            End Get
        End Property


        Private ReadOnly Property Requests As Requests
            Get
                If mRequests Is Nothing Then
                    mRequests = New Requests(Me.Session)
                End If
                Return mRequests
            End Get
        End Property

        ''' <summary>
        ''' Code in this class sees only the interface, although this getter always builds a
        ''' RequestSpecifications.
        ''' </summary>
        Private ReadOnly Property AssignedSpecifications As IRequestSpecifications
            Get
                If mAssignedSpecs Is Nothing Then
                    mAssignedSpecs = New RequestSpecifications(Me.Session)
                End If
                Return mAssignedSpecs
            End Get
        End Property

        ''' <summary>
        ''' Kept apart from the History returned by HistoryObject. Both are built from the same
        ''' Session but are independent, separately cached instances.
        ''' </summary>
        Private ReadOnly Property HistoryManagerObject As History.HistoryManager
            Get
                If mHistoryManager Is Nothing Then
                    mHistoryManager = New History.HistoryManager(Me.Session)
                End If
                Return mHistoryManager
            End Get
        End Property

        ''' <summary>
        ''' The one Public accessor here, so outside code reaches the same cached History this
        ''' Request uses. Reading it creates that instance if it does not exist yet.
        ''' </summary>
        Public ReadOnly Property HistoryObject As History.History
            Get
                If mHistory Is Nothing Then
                    mHistory = New History.History(Me.Session)
                End If
                Return mHistory
            End Get
        End Property

    End Class
End Namespace
