Imports PostSharp.Aspects

' The formula workbench's own aspects, on the PostSharp stand-in's bases. Nothing is woven (PostSharp
' is a stand-in here): these aspects are inert markers that keep the settings their users give.

''' <summary>The formula workbench roles a method can ask for.</summary>
Public Enum UserRolesFWB
    FWBCreateFormula
End Enum

''' <summary>The kinds of access a method can ask for on an application definition.</summary>
Public Enum RnDAccessType
    Read
    Modify
End Enum

''' <summary>The formula workbench's application definitions that access rights are given on.</summary>
Public NotInheritable Class FWBApplicationDefinitions

    Public Const FWB_FORMULATION_MATERIALS As String = "FWB_FORMULATION_MATERIALS"

    Public Shared ReadOnly Property Instance As New FWBApplicationDefinitions

    Private Sub New()
    End Sub
End Class

''' <summary>Lets only users of the given formula workbench role call the marked method.</summary>
<Serializable>
Public Class StandardRolesAspect
    Inherits OnMethodBoundaryAspect

    Public Sub New(aRole As UserRolesFWB)
        Role = aRole
    End Sub

    Public ReadOnly Property Role As UserRolesFWB
End Class

''' <summary>Lets only users with the given access to the application definition call the marked method.</summary>
<Serializable>
Public Class RequiredAccessRight
    Inherits OnMethodBoundaryAspect

    Public Sub New(aApplicationDefinition As String, aAccessType As RnDAccessType)
        ApplicationDefinition = aApplicationDefinition
        AccessType = aAccessType
    End Sub

    Public ReadOnly Property ApplicationDefinition As String
    Public ReadOnly Property AccessType As RnDAccessType
End Class

''' <summary>Asks that the request's materials are saved before the marked method runs.</summary>
<Serializable>
Public Class RequestMaterialsSavedAspect
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Marks a method that edits the materials of a formulation.</summary>
<Serializable>
Public Class FormulationMaterialEditsAspect
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Logs calls of the marked function.</summary>
<Serializable>
Public Class LoggedFunction
    Inherits OnMethodBoundaryAspect
End Class
