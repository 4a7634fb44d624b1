' Hands out four API facades, all built from the one business object factory passed to the public
' constructor. Each facade is created on the first read of its property and cached in its field,
' so later reads return that same instance. The factory is fixed at construction, so every facade
' this object creates shares it.
Imports RnD.API
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.EventManager
Imports RnD.Model

Friend Class CustomizationObjectFactory
    Implements ICustomizationObjectFactory

    ''' <summary>
    ''' ReadOnly, so the factory set by the constructor stays the one every facade below is built
    ''' with.
    ''' </summary>
    Private ReadOnly _mBusinessObjectFactory As BusinessObjectFactory = Nothing
    Private mBusinessLayerAPI As RnD.API.IBusinessLayerAPI = Nothing
    Private mAPI As RnD.API.IAPI = Nothing
    Private mAdvancedAPI As RnD.API.IAdvancedAPI
    Private mEventManagerAPI As RnD.API.IEventManagerAPI = Nothing

    Friend ReadOnly Property BusinessLayerAPI As RnD.API.IBusinessLayerAPI Implements ICustomizationObjectFactory.BusinessLayerAPI
        Get
            ' The Is Nothing check runs only on reads; assigning the field once makes every later
            ' read skip construction and return the stored object.
            If mBusinessLayerAPI Is Nothing Then mBusinessLayerAPI = New RnD.API.BusinessLayerAPI(_mBusinessObjectFactory)
            Return mBusinessLayerAPI
        End Get
    End Property

    Public ReadOnly Property API As RnD.API.IAPI Implements ICustomizationObjectFactory.API
        Get
            If mAPI Is Nothing Then mAPI = New RnD.API.API(_mBusinessObjectFactory)
            Return mAPI
        End Get
    End Property

    Public ReadOnly Property AdvancedAPI As RnD.API.IAdvancedAPI Implements ICustomizationObjectFactory.AdvancedAPI
        Get
            If mAdvancedAPI Is Nothing Then mAdvancedAPI = New RnD.API.AdvancedAPI(_mBusinessObjectFactory)
            Return mAdvancedAPI
        End Get
    End Property

    Public ReadOnly Property EventManagerAPI As RnD.API.IEventManagerAPI Implements ICustomizationObjectFactory.EventManagerAPI
        Get
            If mEventManagerAPI Is Nothing Then mEventManagerAPI = New RnD.API.EventManagerAPI(_mBusinessObjectFactory)
            Return mEventManagerAPI
        End Get
    End Property

    ''' <summary>
    ''' Private, so code outside this class must supply a factory through the other constructor.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Sub New(aBusinessObjectFactory As BusinessObjectFactory)
        _mBusinessObjectFactory = aBusinessObjectFactory
    End Sub
End Class
