' Carries the header data of a workflow template: identity and version, effective dates,
' descriptions, lifecycle and status values, comments and modification state. ID serves both as
' IHasId.ID and as the versioning ObjectId. ObjectType always returns WorkflowTemplate, so
' versioning code identifies every instance as that type. HasComments and ToString are derived
' from ModifyReason and ShortDescription.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    Public Class WorkflowTemplateHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle
        Implements IHasId
        Implements ISupportsVersioning
        Implements IAssignableToWorkspaceDTO


        ''' <summary>
        ''' One nullable property backs two interface members, so setting ID also changes the
        ''' ObjectId seen through ISupportsVersioning.
        ''' </summary>
        Property ID As System.Nullable(Of Decimal) Implements IHasId.ID, ISupportsVersioning.ObjectId

        Property ObjectVersion As System.Nullable(Of Decimal) Implements ISupportsVersioning.ObjectVersion

        ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
            Get
                Return ObjectType.WorkflowTemplate
            End Get
        End Property

        Public Property ShortDescription As String

        Public Property EffectiveFrom As DateTimeOffset?

        Public Property EffectiveTill As DateTimeOffset?

        Public Property Description As String

        Public Property DescriptionDocument As String

        Public Property DescriptionDocumentVersion As Decimal?

        Public Property WorkflowLifeCycle As Decimal?

        Public Property WorkflowLifeCycleVersion As Decimal?

        Public Property InheritAttribute As ThreeState

        Public Property ModifyReason As String

        ''' <summary>
        ''' Nothing and an empty string give False; any other text, even only spaces, gives True.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(ModifyReason)
            End Get
        End Property

        Public Property LogHistory As NullableBool

        Public Property LifeCycleDescription As String

        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion

        Public Property StatusStyle1 As String

        Public Overrides Function ToString() As String
            ' Interpolation turns a Nothing ShortDescription into an empty string, so ToString
            ' does not return Nothing.
            Return $"{ShortDescription}"
        End Function

        Public Property LifeCycle As Decimal?

        Public Property Active As NullableBool

        Public Overloads Property AllowModify As AllowModify

        Property Status As Decimal? Implements IDTOWithLifecycle.Status

        Property StatusDescription As String

        ''' <summary>
        ''' Unlike ID this is not nullable, so a new instance reports 0 until it is set.
        ''' </summary>
        Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

    End Class
End Namespace
