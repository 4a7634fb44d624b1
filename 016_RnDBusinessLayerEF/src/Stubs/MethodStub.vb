' Holds one method's data as a property bag that can be saved through the ISavableStub contract,
' carrying its identifiers, planning and execution details, flags and child method cells. Only the
' three interface members tie it to saving. Every other property is read and written directly with
' no validation, and the class does no work of its own.
Imports RnD.BusinessLayer.EF.Stubs.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Namespace Stubs

    Public Class MethodStub
        Implements ISavableStub

        Private _FloatValue As Double?
        Private _StringValue As String

        ''' <summary>
        ''' Friend, so only code in this assembly can create instances. Every property starts at its
        ''' type's default: nullable fields start as Nothing, and WinSizeX, WinSizeY, Completed and
        ''' ParentModifyable start at zero or False.
        ''' </summary>
        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Supplied through ISavableStub and left as Nothing until a caller assigns a container.
        ''' </summary>
        Public Property ErrorContainer As ErrorContainer Implements ISavableStub.ErrorContainer

        Public Property NodeNumber As Decimal Implements ISavableStub.NodeNumber

        Public Property ModifyFlag As ModifyFlag Implements ISavableStub.ModifyFlag

        Public Property SampleId As Decimal?
        Public Property Method As Decimal?

        Public Property ShortDescription As String
        Public Property SampleShortDescription As String

        Public Property Parameter As Decimal?
        Public Property ParameterNode As Decimal?

        Public Property ParameterGroup As Decimal?
        Public Property ParameterGroupNode As Decimal?

        Public Property MethodClass As String

        Public Property Reanalysis As Decimal?

        Public Property MethodDefinition As Decimal?
        Public Property MethodVersion As Decimal?

        Public Property MethodDefinitionVersion As Decimal?

        Public Property Description As String

        ''' <summary>
        ''' Kept in its own backing field, so setting ValueF leaves ValueS untouched. Both can hold
        ''' values at once, and callers decide which one applies.
        ''' </summary>
        Public Property ValueF As Double?
            Get
                Return _FloatValue
            End Get
            Set(value As Double?)
                _FloatValue = value
            End Set
        End Property

        ''' <summary>
        ''' Returns exactly what was last assigned, including Nothing, with no conversion to or from
        ''' ValueF.
        ''' </summary>
        Public Property ValueS As String
            Get
                Return _StringValue
            End Get
            Set(value As String)
                _StringValue = value
            End Set
        End Property

        Public Property Unit As String

        Public Property ExecutionStartDate As DateTimeOffset?
        Public Property ExecutionEndDate As DateTimeOffset?

        Public Property Executor As Decimal?
        Public Property Equipment As Decimal?
        Public Property EquipmentVersion As Decimal?

        Public Property PlannedExecutor As Decimal?
        Public Property PlannedEquipment As Decimal?
        Public Property PlannedEquipmentVersion As Decimal?

        Public Property ManuallyAdded As NullableBool
        Public Property ManuallyEntered As NullableBool
        Public Property AllowAdd As NullableBool

        Public Property AssignDate As DateTimeOffset?
        Public Property AssignedBy As Decimal?

        Public Property Delay As Decimal?
        Public Property DelayUnit As DelayUnit
        Public Property Format As String
        Public Property Accuracy As Double?
        Public Property RealCost As String
        Public Property RealTime As String
        Public Property Calibration As NullableBool
        Public Property ConfirmComplete As NullableBool
        Public Property AutoRecalculate As NullableBool
        Public Property MethodResultEditable As NullableBool
        Public Property NextCell As Decimal?

        Public Property Sop As String
        Public Property SopVersion As Decimal?
        Public Property PlausLow As Double?
        Public Property PlausHigh As Double?
        Public Property WinSizeX As Decimal
        Public Property WinSizeY As Decimal
        Public Property LogHistory As NullableBool

        Public Property LifeCycle As Decimal?
        Public Property LifeCycleVersion As Decimal?
        Public Property AllowModify As AllowModify
        Public Property Status As Decimal?
        Public Property Active As NullableBool

        Public Property AutoCreateCells As NullableBool

        Public Property Completed As Boolean
        ''' <summary>
        ''' Starts as Nothing because no collection is created here, so a caller must assign one
        ''' before adding cells or enumerating.
        ''' </summary>
        Public Property MethodCells As ICollection(Of MethodCellStub)

        Public Property Sequence As Decimal?

        Public Property TypeName As String

        Public Property ParentModifyable As Boolean

        ''' <summary>
        ''' Explicitly defaults to False, the same as an unset Boolean, so a stub is marked for
        ''' output propagation only when code sets this.
        ''' </summary>
        Public Property IsOutputPropagation As Boolean = False
    End Class

End Namespace
