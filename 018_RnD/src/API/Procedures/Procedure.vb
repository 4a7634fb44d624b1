' Base class for API procedure classes. It keeps the business object factory and also the API and
' business-layer API, which the constructor reads once from the factory session's customization
' factory. All three are exposed to subclasses as read-only properties.
Imports RnD.BusinessLayer.EF.Factory

Namespace API.Procedures

    Friend MustInherit Class Procedure
        Private ReadOnly mAPI As IAPI
        Private ReadOnly mBusinessObjectFactory As BusinessObjectFactory
        Private ReadOnly mBusinessLayerAPI As IBusinessLayerAPI

        ''' <summary>
        ''' Leaves all three fields Nothing, so the properties return Nothing for subclasses built
        ''' this way.
        ''' </summary>
        Protected Sub New()
        End Sub

        Protected Sub New(aBusinessObjectFactory As BusinessObjectFactory)
            mAPI = aBusinessObjectFactory.GenericFactorySession.CustomizationObjectFactory.API
            mBusinessLayerAPI = aBusinessObjectFactory.GenericFactorySession.CustomizationObjectFactory.BusinessLayerAPI
            mBusinessObjectFactory = aBusinessObjectFactory
        End Sub

        Friend ReadOnly Property BusinessLayerAPI As IBusinessLayerAPI
            Get
                Return mBusinessLayerAPI
            End Get
        End Property


        Friend ReadOnly Property API As IAPI
            Get
                Return mAPI
            End Get
        End Property

        Friend ReadOnly Property BusinessObjectFactory As BusinessObjectFactory
            Get
                Return mBusinessObjectFactory
            End Get
        End Property

    End Class

End Namespace
