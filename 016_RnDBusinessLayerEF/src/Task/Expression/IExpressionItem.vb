Namespace Task.Expression
''' <summary>
''' Represents a node in a logical expression
''' </summary>
Public Interface IExpressionItem
    ''' <summary>
    ''' Provides the logic of the node
    ''' </summary>
    Function Logic() As String
End Interface


End Namespace
