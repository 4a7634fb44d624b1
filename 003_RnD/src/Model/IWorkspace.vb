Imports RnD.Common.Enums
Imports RnD.Model.Interfaces
Imports RnD.Model.BaseTypes

Namespace Model
    ''' <summary>
    ''' The workspace itself has only one settable member, Description. Its contents come through
    ''' Objects.
    ''' </summary>
    Public Interface IWorkspace
        Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, IHasAttributes

        ReadOnly Property ID As Nullable(Of Decimal)
        ReadOnly Property ShortDescription As String
        Property Description As String
        ReadOnly Property CreatedBy As Nullable(Of Decimal)
        ReadOnly Property CreatedByUsername() As String
        ReadOnly Property AccessRight As AccessRight
        ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)
        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
        ''' <summary>
        ''' This is read-only, so workspace contents cannot be added or removed through this
        ''' property.
        ''' </summary>
        ReadOnly Property Objects As IReadOnlyCollection(Of IWorkspaceObject)

    End Interface

    ''' <summary>
    ''' Workspace content : Contains objects
    ''' </summary>
    Public Interface IWorkspaceObject
        ''' <summary>
        ''' Id of workspace
        ''' </summary>
        ReadOnly Property Workspace As Nullable(Of Decimal)
        ''' <summary>
        ''' Short description of the workspace content object
        ''' </summary>
        ReadOnly Property ShortDescription As String
        ''' <summary>
        ''' Description of the workspace content object
        ''' </summary>
        ReadOnly Property Description As String
        ''' <summary>
        ''' Type of the workspace content object
        ''' </summary>
        ReadOnly Property ObjectType As String
        ''' <summary>
        ''' Sequence of the workspace content object
        ''' </summary>
        ReadOnly Property Sequence As Nullable(Of Decimal)
        ''' <summary>
        ''' Unique Id of workspace content object
        ''' </summary>
        ReadOnly Property UniqueId As Decimal

    End Interface

End Namespace
