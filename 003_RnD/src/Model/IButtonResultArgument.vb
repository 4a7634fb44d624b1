Namespace Model
''' <summary>
''' Name and Value are both strings, and nothing in the type prevents duplicate names.
''' </summary>
Public Interface IButtonResultArgument
    ''' <summary>
    ''' Argument name
    ''' </summary>
    ''' <returns></returns>
    Property Name As String
    ''' <summary>
    ''' Argument value
    ''' </summary>
    ''' <returns></returns>
    Property Value As String
End Interface
End Namespace
