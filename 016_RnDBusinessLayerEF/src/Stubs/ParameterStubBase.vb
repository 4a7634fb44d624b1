' Holds the field values of one parameter as a plain data object, reached through three
' interfaces: saving bookkeeping (error container, modify flag, node number), initialization
' context (sample, request, template, worksheet and similar identifiers), and value data (string
' and floating value, unit, format, type name). The only logic is the NodeNumber mapping onto
' ParameterGroupNode. Every other member is an auto-property with no checks, so callers handle
' validation and may set members in any order.
Imports RnD.BusinessLayer.EF.Stubs.Interfaces

Namespace Stubs

    Public Class ParameterStubBase
        Implements ISavableStub
        Implements IInitializer
        Implements Global.RnD.Common.Interfaces.IHasValues


        Public Property ErrorContainer As Global.RnD.Common.Exceptions.ErrorContainer Implements ISavableStub.ErrorContainer
        Public Property ModifyFlag As Global.RnD.Common.Enums.ModifyFlag Implements ISavableStub.ModifyFlag

        ''' <summary>
        ''' Being Friend, the constructor lets only code in the same assembly create instances,
        ''' whether directly or through derived classes.
        ''' </summary>
        Friend Sub New()

        End Sub


        ''' <summary>
        ''' NodeNumber reads and writes ParameterGroupNode, so both names share one stored value.
        ''' Getting returns 0 when the node is Nothing, so an unset node gives 0D and node 12 gives
        ''' 12D. Setting always stores a value, so after NodeNumber = 0 the node holds 0 rather than
        ''' Nothing. Because ParameterGroupNode is Overridable, a derived override changes what
        ''' NodeNumber reads and writes as well.
        ''' </summary>
        Public Overridable Property NodeNumber As Decimal Implements ISavableStub.NodeNumber
            Get
                Dim result As Decimal
                If Not ParameterGroupNode.HasValue Then
                    result = 0D
                Else
                    result = ParameterGroupNode.Value
                End If
                Return result
            End Get
            Set(aValue As Decimal)
                ParameterGroupNode = aValue
            End Set
        End Property

        Public Property ReferenceDate As DateTimeOffset? Implements IInitializer.ReferenceDate
        Public Property RequestId As Decimal? Implements IInitializer.RequestId
        Public Property Template As Decimal? Implements IInitializer.Template
        Public Property TemplateVersion As Decimal? Implements IInitializer.TemplateVersion

        ''' <summary>
        ''' The interface's ShortDescription maps to this private property, not to the public
        ''' ShortDescription below. A value set through IInitializer does not appear in
        ''' ShortDescription, and the reverse also holds.
        ''' </summary>
        Private Property SampleShortDescription As String Implements IInitializer.ShortDescription

        Public Property SampleId As Decimal Implements IInitializer.SampleId

        Public Property Context As Decimal Implements IInitializer.Context
        Public Property WorksheetId As Decimal? Implements IInitializer.WorksheetId
        Public Property WorkflowId As Decimal? Implements IInitializer.WorkflowId
        Public Property ChartId As Decimal? Implements IInitializer.ChartId
        Public Property SpecificationId As Decimal? Implements IInitializer.SpecificationId
        Public Property SpecificationVersion As Decimal? Implements IInitializer.SpecificationVersion
        Public Property EnquiryId As Decimal? Implements IInitializer.EnquiryId
        Public Property SchedulerId As Decimal Implements IInitializer.SchedulerId
        Public Property PlateId As Decimal? Implements IInitializer.PlateId

        ''' <summary>
        ''' Nothing here means no group node, which NodeNumber reports as 0.
        ''' </summary>
        Public Overridable Property ParameterGroupNode As Decimal?
        Public Property ParameterGroup As Decimal?
        Public Property ShortDescription As String
        Public Property ParameterProfileVersion As Decimal?
        Public Property ContextKey1 As String
        Public Property ContextKey2 As String
        Public Property ContextKey3 As String
        Public Property ContextKey4 As String
        Public Property ContextKey5 As String
        Public Property Description As String Implements IInitializer.Description
        ''' <summary>
        ''' ValueS and ValueF are stored independently, and nothing here keeps the string and
        ''' numeric forms consistent.
        ''' </summary>
        Public Property ValueS As String Implements Global.RnD.Common.Interfaces.IHasValues.ValueS
        Public Property Unit As String Implements Global.RnD.Common.Interfaces.IHasValues.Unit
        Public Property ValueF As Double? Implements Global.RnD.Common.Interfaces.IHasValues.ValueF
        Public Property ManuallyEntered As Global.RnD.Common.Enums.NullableBool
        Public Property ManuallyAdded As Global.RnD.Common.Enums.NullableBool
        Public Property ExecutionStartDate As DateTimeOffset?
        Public Property ExecutionEndDate As DateTimeOffset?
        Public Property Executor As Decimal?
        Public Property PlannedExecutor As Decimal?
        Public Property AssignDate As DateTimeOffset?
        Public Property AssignedBy As Decimal?
        Public Property Format As String Implements Global.RnD.Common.Interfaces.IHasValues.Format
        Public Property Delay As Decimal?
        Public Property DelayUnit As Global.RnD.Common.Enums.DelayUnit
        Public Property LogHistory As Global.RnD.Common.Enums.NullableBool
        Public Property LifeCycle As Decimal?
        Public Property LifeCycleVersion As Decimal?
        Public Property AllowModify As Global.RnD.Common.Enums.AllowModify
        Public Property Active As Global.RnD.Common.Enums.NullableBool

        Public Property Status As Decimal?
        Public Property Position As Integer
        Public Property Sequence As Decimal?
        Public Property TypeName As String Implements Global.RnD.Common.Interfaces.IHasValues.TypeName


    End Class

End Namespace
