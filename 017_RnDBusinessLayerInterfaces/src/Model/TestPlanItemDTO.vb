' Serializable carrier for one test plan item, filled and read through the ITestPlanItem interface
' it implements on top of BaseDTO. Every member is an auto-property with no logic, so values pass
' through unchanged. The parameter profile, context, parameter definition and method definition
' identifiers are nullable decimals, so each can be left unset.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model

''' <summary>
''' Runtime serialization also needs BaseDTO and every field type to be serializable; a member type
''' that is not would make serialization fail at run time.
''' </summary>
<Serializable> _
Public Class TestPlanItemDTO
    Inherits BaseDTO
    Implements ITestPlanItem

    Public Property ShortDescription As String Implements ITestPlanItem.ShortDescription
    Public Property Description As String Implements ITestPlanItem.Description
    ''' <summary>
    ''' Version, like the Boolean flags, defaults to 0 or False when a caller leaves it unset.
    ''' </summary>
    Public Property Version As Decimal Implements ITestPlanItem.Version
    Public Property ObjectType As ObjectType Implements ITestPlanItem.ObjectType
    Public Property HasChildren As Boolean Implements ITestPlanItem.HasChildren
    Public Property IsDefinition As Boolean Implements ITestPlanItem.IsDefinition
    Public Property AssignmentState As ThreeState Implements ITestPlanItem.AssignmentState
    Public Property ConfirmAssignment As NullableBool Implements ITestPlanItem.ConfirmAssignment
    ''' <summary>
    ''' Nullable members default to Nothing rather than 0, so an absent id stays distinguishable
    ''' from a real zero.
    ''' </summary>
    Public Property ParameterProfileId As Decimal? Implements ITestPlanItem.ParameterProfileId
    Public Property ParameterProfileSeq As Decimal? Implements ITestPlanItem.ParameterProfileSeq
    Public Property ParameterGroupNode As Decimal? Implements ITestPlanItem.ParameterGroupNode
    Public Property Context As Decimal? Implements ITestPlanItem.Context
    Public Property ContextDescription As String Implements ITestPlanItem.ContextDescription
    ''' <summary>
    ''' Five separate string slots; none is checked or combined here.
    ''' </summary>
    Public Property ContextKey1 As String Implements ITestPlanItem.ContextKey1
    Public Property ContextKey2 As String Implements ITestPlanItem.ContextKey2
    Public Property ContextKey3 As String Implements ITestPlanItem.ContextKey3
    Public Property ContextKey4 As String Implements ITestPlanItem.ContextKey4
    Public Property ContextKey5 As String Implements ITestPlanItem.ContextKey5
    Public Property ParameterDefinitionId As Decimal? Implements ITestPlanItem.ParameterDefinitionId
    Public Property ParameterDefinitionSeq As Decimal? Implements ITestPlanItem.ParameterDefinitionSeq
    Public Property ParameterDefinitionPosition As Decimal? Implements ITestPlanItem.ParameterDefinitionPosition
    Public Property ParameterNode As Decimal? Implements ITestPlanItem.ParameterNode
    Public Property MethodDefinitionId As Decimal? Implements ITestPlanItem.MethodDefinitionId
    Public Property MethodDefinitionSeq As Decimal? Implements ITestPlanItem.MethodDefinitionSeq
    Public Property MethodNode As Decimal? Implements ITestPlanItem.MethodNode
    Public Property Loaded As Boolean Implements ITestPlanItem.Loaded
    Public Property FrequencyType As RnD.Common.Enums.FrequencyType Implements ITestPlanItem.FrequencyType
    Public Property IsConfigChild As Boolean Implements ITestPlanItem.IsConfigChild

End Class

End Namespace
