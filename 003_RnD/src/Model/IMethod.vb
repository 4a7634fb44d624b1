' Describes a method instance, located by nullable sample, parameter group, parameter and method
' IDs with their node numbers, plus a reanalysis value. It exposes status, definition version and
' manual-entry flags, settable descriptions, completion and calibration flags, and execution and
' assign dates. It also offers read-only attributes and method cells, and inherits the life-cycle,
' values, executors, sync, translation and attribute contracts.
Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces


Namespace Model

    Public Interface IMethod
        Inherits IStandardCustomizationObject
        Inherits Interfaces.ICustomizationObjectWithLifeCycle
        Inherits BaseTypes.ICustomizationObjectHasValues
        Inherits BaseTypes.IHasExecutors
        Inherits ISynchronizable
        Inherits BaseTypes.ICustomizationObjectWithTranslations
        Inherits BaseTypes.IHasAttributes


        ''' <summary>
        ''' The same sample, parameter group, parameter and method chain of IDs and node numbers
        ''' also appears on IEquipmentIntervention.
        ''' </summary>
        ReadOnly Property Sample() As Nullable(Of Decimal)
        ReadOnly Property ParameterGroup() As Nullable(Of Decimal)
        ReadOnly Property ParameterGroupNode() As Nullable(Of Decimal)
        ReadOnly Property Parameter() As Nullable(Of Decimal)
        ReadOnly Property ParameterNode() As Nullable(Of Decimal)
        ReadOnly Property Method() As Nullable(Of Decimal)
        ReadOnly Property MethodNode() As Nullable(Of Decimal)
        ReadOnly Property Reanalysis() As Nullable(Of Decimal)
        ReadOnly Property StatusDescription() As String
        ReadOnly Property MethodDefinitionVersion() As Nullable(Of Decimal)

        ReadOnly Property ManuallyEntered() As Enums.NullableBool
        ReadOnly Property SampleShortDescription() As String
        ReadOnly Property ManuallyAdded() As Enums.NullableBool


        Property ShortDescription() As String
        Property Description() As String

        ''' <summary>
        ''' ConfirmComplete can be set, while Completed is a read-only nullable Boolean, and the
        ''' interface does not tie the two together.
        ''' </summary>
        Property ConfirmComplete() As Enums.NullableBool
        ReadOnly Property Completed() As Nullable(Of Boolean)
        Property Calibration() As Enums.NullableBool


        ''' <summary>
        ''' ExecutionEndDate and ExecutionStartDate are both settable and nullable, and the
        ''' interface lists them in separate places.
        ''' </summary>
        Property ExecutionEndDate() As Nullable(Of DateTimeOffset)
        ReadOnly Property Attributes() As IReadOnlyCollection(Of IAttribute)

        ReadOnly Property MethodCells() As IReadOnlyCollection(Of IMethodCell)

        Property ExecutionStartDate() As Nullable(Of DateTimeOffset)
        Property AssignDate() As Nullable(Of DateTimeOffset)
    End Interface

End Namespace
