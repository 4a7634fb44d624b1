' Carries one scheduler template header between layers: its version identity and effective period,
' descriptive texts, lifecycle and status values, and the workspace and context keys. The data
' annotations and the MaxRangeDecimal attributes put length and numeric limits on the fields they
' mark, and ObjectVersion is required. A single ID value is exposed to callers through both the
' versioning contract and IHasId. The versioning contract also gets a fixed object type.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    Public Class SchedulerTemplateHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle, ISupportsVersioning, IHasId, IHasContext, IAssignableToWorkspaceDTO

#Region "Properties"

        'Versioning
        Public Property ID As Decimal? Implements ISupportsVersioning.ObjectId, IHasId.ID
        ''' <summary>
        ''' ObjectVersion is the only property marked Required, so validation fails while it is
        ''' Nothing even though its type is nullable.
        ''' </summary>
        <Required()>
        <MaxRangeDecimal(12, 4)>
        Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion
        Public Property EffectiveFrom As DateTimeOffset?
        Public Property EffectiveTill As DateTimeOffset?

        Public Property SchedulerTask As Decimal
        <MaxLength(80)>
        Public Property Description As String
        <MaxRangeDecimal(5)>
        Public Property LastCount As Decimal
        <MaxLength(20)>
        Public Property ShortDescription As String
        Public Property InheritAttribute As ThreeState
        Public Property LogHistory As NullableBool

        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
        <MaxLength(40)>
        Public Property LifeCycleDescription As String
        Public Property SchedulerLifeCycleID As Decimal?
        Public Property SchedulerLifeCycleVersion As Decimal?

        <MaxLength(255)>
        Public Property StatusStyle1 As String


        ''' <summary>
        ''' Lists and debug views show the short description, so an instance whose ShortDescription
        ''' is unset renders as Nothing rather than the class name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ShortDescription
        End Function


#End Region


#Region "IDTOWithLifecycle"

        Public Property Active As NullableBool
        Public Property AllowModify As AllowModify

        Public Property LifeCycle As Decimal?
        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
        Public Property StatusDescription As String
        ''' <summary>
        ''' There is no setter and no backing state, so every instance reports
        ''' SchedulerTemplateHeader regardless of its other values.
        ''' </summary>
        Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
            Get
                Return Global.RnD.Common.Enums.ObjectType.SchedulerTemplateHeader
            End Get
        End Property
#End Region

#Region "Data"

        ''' <summary>
        ''' UNIQUE_ID is non-nullable, so a header that was never assigned one reports 0 through
        ''' IAssignableToWorkspaceDTO rather than Nothing.
        ''' </summary>
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
        Public Property CONTEXT As Decimal? Implements IHasContext.CONTEXT

#End Region

    End Class


End Namespace
