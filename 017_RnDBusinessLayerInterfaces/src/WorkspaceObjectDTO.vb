' Carries one object listed in a workspace, combining its identity, descriptions, lifecycle status
' and up to five context keys with their descriptions. It exposes ID, UNIQUE_ID, LifecycleVersion
' and Status through the three interfaces it implements. Only the two description fields carry
' length limits.
Imports System.ComponentModel.DataAnnotations

Public Class WorkspaceObjectDTO
    Inherits Global.RnD.Common.Interfaces.BaseDTO
    Implements Global.RnD.Common.Interfaces.IHasId, Global.RnD.Common.Interfaces.IAssignableToWorkspaceDTO, Model.Interfaces.IDTOWithLifecycle


    Public Sub New()
        MyBase.New()
    End Sub

    '    'RESLT.RSLTWSPC
    Public Property ID As Decimal? Implements Global.RnD.Common.Interfaces.IHasId.ID


    '   'RESLT.RSLTNAME 
    <MaxLength(20)>
    Public Property ShortDescription As String

    '   'RESLT.RSLTNAML
    <MaxLength(80)>
    Public Property Description As String

    'RESLT.RSLTUMUSR
    Public Property CreatedBy As Decimal?

    Public Property EntityObjectType As String

    Public Property Sequence As Decimal?

    ''' <summary>
    ''' The workspace (WP) whose content row this object was read from.
    ''' </summary>
    Public Property Workspace As Decimal?

    ''' <summary>
    ''' Unlike ID, this key is not nullable, so it reads as 0 until it is set.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IAssignableToWorkspaceDTO.UNIQUE_ID

    Public Property ObjectType As String

    Public Property RequestClass As String

    Public Property ConfigurableType As String

    'from state of the lifecycle relatedd to this workspace
    Public Property StatusDescription As String
    Public Property StatusColor As String

    ''' <summary>
    ''' Active and CanBeOpened use the three-state NullableBool instead of Boolean.
    ''' </summary>
    Public Property Active As Global.RnD.Common.Enums.NullableBool
    Public Property AllowModify As Global.RnD.Common.Enums.AllowModify

    Public Property LifeCycle As Decimal?

    Public Property LifecycleVersion As Decimal? Implements Model.Interfaces.IDTOWithLifecycle.LifecycleVersion

    ''' <summary>
    ''' Together with LifecycleVersion, this is the lifecycle data exposed through
    ''' IDTOWithLifecycle, while StatusDescription and StatusColor hold plain text alongside it.
    ''' </summary>
    Public Property Status As Decimal? Implements Model.Interfaces.IDTOWithLifecycle.Status

    Private Property StatusDescription1 As String

    Public Property Version As Decimal

    Public Overrides Function ToString() As String
        ' Shows only ShortDescription, and a Nothing value formats as an empty string.
        Return String.Format("{0}", ShortDescription)
    End Function


    Public Property PrimaryKeys As List(Of Global.RnD.Common.Model.PrimaryKey)

    ''' <summary>
    ''' The five context keys are independent strings, and each one is paired with a matching
    ''' description property below.
    ''' </summary>
    Public Property ContextKey1 As String

    Public Property ContextKey2 As String

    Public Property ContextKey3 As String

    Public Property ContextKey4 As String

    Public Property ContextKey5 As String

    Public Property ContextDescription As String

    Public Property ContextKey1Description As String

    Public Property ContextKey2Description As String

    Public Property ContextKey3Description As String

    Public Property ContextKey4Description As String

    Public Property ContextKey5Description As String

    Public Property CanBeOpened As Global.RnD.Common.Enums.NullableBool
End Class
