Namespace Model.BaseTypes
    ''' <summary>
    ''' Marks customization objects that can be assigned to, or removed from, a workspace.
    ''' </summary>
    Public Interface ICustomisationObjectAssignableToWorkspace
        Inherits ICustomizationObject
    End Interface
End Namespace
