Namespace Model
    ''' <summary>
    ''' Marks customization objects whose values a chart can be created for or assigned to.
    ''' </summary>
    Public Interface IAssignableToChart
    End Interface
End Namespace
