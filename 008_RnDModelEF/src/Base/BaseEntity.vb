''' <summary>
''' Base class of the entities of the model. It holds the state the entities share without declaring
''' it themselves.
''' </summary>
Public MustInherit Class BaseEntity

    ''' <summary>
    ''' Backing list of LifeCycleEvaluationPath for the entities with a lifecycle; Nothing until the
    ''' property creates it.
    ''' </summary>
    Protected mLifeCycleEvaluationPath As List(Of Decimal?)

End Class
