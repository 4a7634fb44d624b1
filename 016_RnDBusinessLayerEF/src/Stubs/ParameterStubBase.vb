Imports RnD.BusinessLayer.EF.Stubs.Interfaces

Namespace Stubs

    ''' <summary>
    ''' Holds one parameter's values for saving.
    ''' </summary>
    Public Class ParameterStubBase
        Implements ISavableStub
        Implements IInitializer


        Public Property ErrorContainer As Global.RnD.Common.Exceptions.ErrorContainer Implements Global.RnD.Common.Interfaces.IBaseStub.ErrorContainer
        Public Property ModifyFlag As Global.RnD.Common.Enums.ModifyFlag Implements Global.RnD.Common.Interfaces.IBaseStub.ModifyFlag

        ''' <summary>
        ''' Because the constructor is Friend, only code in this assembly can create this class or
        ''' derive from it.
        ''' </summary>
        Friend Sub New()

        End Sub


        Public Overridable Property NodeNumber As Decimal
            Get
                Dim result As Decimal
                ' A missing group node reads as 0, so callers of NodeNumber cannot tell an absent
                ' node from node 0.
                If Not ParameterGroupNode.HasValue Then
                    result = 0D
                Else
                    result = ParameterGroupNode.Value
                End If
                Return result
            End Get
            Set(aValue As Decimal)
                ' Writing here always stores a value, so assigning 0 turns a missing node into an
                ' explicit 0. Both members are Overridable, so overriding ParameterGroupNode
                ' changes what this property reads and writes.
                ParameterGroupNode = aValue
            End Set
        End Property

        Public Property ReferenceDate As DateTimeOffset? Implements ISavableStub.ReferenceDate
        Public Property RequestId As Decimal? Implements ISavableStub.RequestId
        Public Property Template As Decimal?
        Public Property TemplateVersion As Decimal?

        ''' <summary>
        ''' IInitializer.ShortDescription maps to this private property, not to the public
        ''' ShortDescription. A description set through IInitializer therefore stays separate from
        ''' the one saved through ISavableStub.
        ''' </summary>
        Private Property SampleShortDescription As String Implements IInitializer.ShortDescription

        Public Property SampleId As Decimal Implements ISavableStub.SampleId

        ''' <summary>
        ''' Context and SchedulerId are not nullable and read 0 until set, unlike the other link
        ''' IDs.
        ''' </summary>
        Public Property Context As Decimal
        Public Property WorksheetId As Decimal? Implements ISavableStub.WorksheetId
        Public Property WorkflowId As Decimal? Implements ISavableStub.WorkflowId
        Public Property ChartId As Decimal? Implements ISavableStub.ChartId
        Public Property SpecificationId As Decimal? Implements ISavableStub.SpecificationId
        Public Property SpecificationVersion As Decimal? Implements ISavableStub.SpecificationVersion
        Public Property EnquiryId As Decimal? Implements ISavableStub.EnquiryId
        Public Property SchedulerId As Decimal
        Public Property PlateId As Decimal? Implements ISavableStub.PlateId

        Public Overridable Property ParameterGroupNode As Decimal?
        Public Property ParameterGroup As Decimal?
        Public Property ShortDescription As String Implements ISavableStub.ShortDescription
        Public Property ParameterProfileVersion As Decimal?
        Public Property ContextKey1 As String Implements ISavableStub.ContextKey1
        Public Property ContextKey2 As String Implements ISavableStub.ContextKey2
        Public Property ContextKey3 As String Implements ISavableStub.ContextKey3
        Public Property ContextKey4 As String Implements ISavableStub.ContextKey4
        Public Property ContextKey5 As String Implements ISavableStub.ContextKey5
        Public Property Description As String Implements ISavableStub.Description
        Public Property ValueS As String Implements ISavableStub.ValueS
        Public Property Unit As String Implements ISavableStub.Unit
        Public Property ValueF As Double? Implements ISavableStub.ValueF
        Public Property ManuallyEntered As Global.RnD.Common.Enums.NullableBool Implements ISavableStub.ManuallyEntered
        Public Property ManuallyAdded As Global.RnD.Common.Enums.NullableBool
        Public Property ExecutionStartDate As DateTimeOffset? Implements ISavableStub.ExecutionStartDate
        Public Property ExecutionEndDate As DateTimeOffset? Implements ISavableStub.ExecutionEndDate
        Public Property Executor As Decimal? Implements ISavableStub.Executor
        Public Property PlannedExecutor As Decimal?
        Public Property AssignDate As DateTimeOffset?
        Public Property AssignedBy As Decimal?
        Public Property Format As String
        Public Property Delay As Decimal? Implements ISavableStub.Delay
        Public Property DelayUnit As Global.RnD.Common.Enums.DelayUnit Implements ISavableStub.DelayUnit
        Public Property LogHistory As Global.RnD.Common.Enums.NullableBool
        Public Property LifeCycle As Decimal?
        Public Property LifeCycleVersion As Decimal?
        Public Property AllowModify As Global.RnD.Common.Enums.AllowModify
        Public Property Active As Global.RnD.Common.Enums.NullableBool

        Public Property Status As Decimal?
        Public Property Position As Integer Implements ISavableStub.Position
        Public Property Sequence As Decimal?
        Public Property TypeName As String


    End Class

End Namespace
