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

    ''' <summary>
    ''' The text shown for an entity (RnDConnection.GetStringFunction), for the entities that ask
    ''' for it unqualified.
    ''' </summary>
    Protected Shared Function GetStringFunction(aEntity As IEntity) As String
        Return RnDConnection.GetStringFunction(aEntity)
    End Function

End Class
