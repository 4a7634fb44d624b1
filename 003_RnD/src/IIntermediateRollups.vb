''' <summary>
''' Interface representing the result of intermediate roll up
''' </summary>
Public Interface IIntermediateRollups
    ''' <summary>
    ''' List of the intermediate rollups
    ''' </summary>
    Property Intermediate() As List(Of IIntermediateRollup)
    ''' <summary>
    ''' Has the same element type as Intermediate; both lists are settable and can be replaced
    ''' whole.
    ''' </summary>
    Property CurrentComponents() As List(Of IIntermediateRollup)
End Interface
