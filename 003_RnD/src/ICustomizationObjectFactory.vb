''' <summary>
''' Exposes four read-only API entry points: standard, advanced, business-layer and event-manager.
''' </summary>
Public Interface ICustomizationObjectFactory
    ReadOnly Property API() As API.IAPI
    ReadOnly Property AdvancedAPI() As API.IAdvancedAPI
    ReadOnly Property BusinessLayerAPI() As API.IBusinessLayerAPI
    ReadOnly Property EventManagerAPI() As API.IEventManagerAPI

End Interface
