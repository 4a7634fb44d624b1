Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Interfaces

Namespace Model
''' <summary>
'''Individual task header data which is meant to be showed in lists, shortcuts, from all tasks
''' </summary>
''' <remarks>Data transfer object for tasks without full task details</remarks>
Public Class TaskDefinitionHeaderDTO
    Inherits BaseDTO
    Implements IDTOWithLifecycle
    Implements ISupportsVersioning
    Implements IHasId
    Implements IAssignableToWorkspaceDTO
    ''' <summary>
    ''' Short description for task
    ''' </summary>
    Public Property ShortDescription As String
    ''' <summary>
    ''' Container so use type to get the icon
    ''' </summary>
    Public Property TaskType As String
    Public Property TaskTypeDescription As String

    ''' <summary>
    ''' External unique anchor - must be readonly for modification
    ''' </summary>
    Public Property ID As Nullable(Of Decimal) Implements ISupportsVersioning.ObjectId, IHasId.ID

    ''' <summary>
    ''' External unique anchor to verify readonly access - to see if it matches actual object version
    ''' </summary>
    Public Property ObjectVersion() As Nullable(Of Decimal) Implements ISupportsVersioning.ObjectVersion

    ''' <summary>
    ''' Long description (needed in runtime for non I18N installation and if I18 is missing for some language)
    ''' </summary>
    Public Property Description As String
    ''' <summary>
    ''' Lists validity
    ''' </summary>
    Public Property EffectiveFrom() As Nullable(Of DateTimeOffset)

    ''' <summary>
    ''' Lists validity
    ''' </summary>
    Public Property EffectiveTill() As Nullable(Of DateTimeOffset)
    ''' <summary>
    ''' SQL code to evaluate
    ''' </summary>
    Public Property SqlValue() As String

    Public Property HasTaskOfTypeRqClass() As Boolean

    Public Property Active() As NullableBool
    Public Property AllowModify() As AllowModify
    Public Property OverridenIsEnabled() As NullableBool

    ''' <summary>
    ''' Only LifecycleVersion and Status go through IDTOWithLifecycle. LifeCycle and the description
    ''' fields are plain data.
    ''' </summary>
    Public Property LifecycleVersion() As Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion
    Public Property LifeCycle() As Nullable(Of Decimal)
    Public Property LifeCycleDescription() As String
    Public Property Status() As Nullable(Of Decimal) Implements IDTOWithLifecycle.Status
    Public Property StatusDescription() As String
    Public Property StatusStyle1 As String
    ''' <summary>
    ''' Fixed to TaskDefinitionHeader and not overridable, so a TaskDefinitionFullDTO also reports
    ''' this type for versioning.
    ''' </summary>
    Public ReadOnly Property ObjectType() As ObjectType Implements ISupportsVersioning.ObjectType
        Get
            Return ObjectType.TaskDefinitionHeader
        End Get
    End Property
    ''' <summary>
    ''' Kept apart from ID. It is non-nullable and reads 0 until set, while ID can be Nothing.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

    'Nullable field to override default value that comes from definition task
    Public Property LogHistory As Global.RnD.Common.Enums.NullableBool

    Public Property UserId As Nullable(Of Decimal)
    ''' <summary>
    ''' Starts as NotSet, so an unassigned value can be told apart from an explicit choice.
    ''' </summary>
    Public Property IsPersonalTask As Global.RnD.Common.Enums.ThreeState = Global.RnD.Common.Enums.ThreeState.NotSet
End Class
End Namespace
