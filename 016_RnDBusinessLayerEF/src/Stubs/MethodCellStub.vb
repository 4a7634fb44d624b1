' Holds one cell of a method layout as a plain mutable record: where it sits and how big it is,
' how it displays and validates, a numeric and a text value, and the save routing fields. The
' interfaces let general code reach the values, comment, modify state and errors without knowing
' this type. No property runs logic beyond storing its value. Nothing here keeps one property in
' step with another.
Option Explicit On
Option Strict On
Option Infer Off

Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Stubs.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Stubs

Public Class [MethodCellStub]

    Implements [ISavableStub]
    Implements [IHasValues]
    Implements [IHasComment]
    Implements [IBaseStub]

    ''' <summary>
    ''' Backing field for ValueF. It is nullable, so a cell with no number stays distinct from a
    ''' cell holding zero.
    ''' </summary>
    Private _FloatValue As [Double]?
    ''' <summary>
    ''' Backing field for ValueS. It is stored separately from _FloatValue, and neither setter
    ''' touches the other.
    ''' </summary>
    Private _StringValue As String

    ''' <summary>
    ''' Only code in this assembly can create the stub. Every property starts at its type default:
    ''' Nothing for nullable and reference types, zero or the first enum member otherwise.
    ''' </summary>
    Friend Sub New()
    End Sub

    'Common Event Method Cell Properties
    Public Property [SampleId] As Decimal?

    Public Property [ParameterGroup] As Decimal?
    Public Property [ParameterGroupNode] As Decimal?
    Public Property [Parameter] As Decimal?
    Public Property [ParameterNode] As Decimal?
    Public Property [Method] As Decimal?
    Public Property [MethodNode] As Decimal?
    Public Property [MethodDefinition] As Decimal?
    Public Property [MethodDefinitionVersion] As Decimal?
    Public Property [Reanalysis] As Decimal?
    Public Property [ColumnGroup] As String
    Public Property [RadioButtonGroup] As String
    Public Property [Cell] As [Decimal]?
    Public Property [CellShortDescription] As String
    Public Property [CellNode] As [Decimal]?

    ''' <summary>
    ''' Get and set pass straight through to _FloatValue with no conversion, rounding or validation.
    ''' </summary>
    Public Property [ValueF] As [Double]? Implements IHasValues.ValueF
        Get
            Return _FloatValue
        End Get
        Set(value As [Double]?)
            _FloatValue = value
        End Set
    End Property

    Public Property [ValueS] As String Implements IHasValues.ValueS
        Get
            Return _StringValue
        End Get
        Set(value As String)
            _StringValue = value
        End Set
    End Property

    ''' <summary>
    ''' RawValue is independent of ValueF, so assigning either one leaves the other unchanged.
    ''' </summary>
    Public Property [RawValue] As [Double]?

    Public Property [DisplayTitle] As String
    Public Property [CellDefinition] As String
    Public Property [CellDefinitionVersion] As String
    Public Property [WinSizeX] As [Decimal]
    Public Property [WinSizeY] As [Decimal]
    Public Property [PositionX] As [Decimal]
    Public Property [PositionY] As [Decimal]
    Public Property [CellType] As [CellType]
    Public Property [IsProtected] As [ThreeState]
    Public Property [IsMandatory] As [ThreeState]
    Public Property [IsHidden] As [ThreeState]
    Public Property [Equipment] As [Decimal]?
    Public Property [EquipmentVersion] As [Decimal]?
    Public Property [DefaultValue] As String
    Public Property [DefaultValueType] As [DefaultValueType]
    ''' <summary>
    ''' Format and Unit are plain auto-properties exposed through IHasValues beside ValueF and
    ''' ValueS.
    ''' </summary>
    Public Property [Format] As String Implements IHasValues.Format
    Public Property [Sequence] As [Decimal]?
    Public Property [Align] As String
    Public Property [Unit] As String Implements IHasValues.Unit
    Public Property [CalculationType] As String
    Public Property [CalculationFormula] As String
    Public Property [ValidationFunction] As String
    Public Property [PostActionFunction] As String
    Public Property [MaxX] As [Decimal]
    Public Property [MaxY] As [Decimal]
    Public Property [Component] As [Decimal]?
    Public Property [Dilution] As [Decimal]?
    Public Property [MultiSelect] As String
    Public Property [DefaultAttributeLevel] As ObjectType
    Public Property [SaveType] As SaveType
    Public Property [SaveParameterGroup] As Decimal
    Public Property [SaveParameter] As Decimal
    Public Property [SaveMethod] As Decimal
    Public Property [SaveEquipment] As Decimal?
    Public Property [SaveId] As String
    Public Property [CreateNew] As String
    Public Property [CommentRequired] As NullableBool
    Public Property [Comment] As String Implements IHasComment.Comment
    Public Property [LookUpPtr] As LookUpPtrMTCELL
    Public Property [ValueList] As ValueList(Of ValueListBaseDTO)
    Public Property [SpreadSheet] As SpreadSheetDTO

    Public Property [Version] As [Decimal]?
    Public Property [LayoutId] As [Decimal]?
    ''' <summary>
    ''' ModifyFlag, NodeNumber and ErrorContainer make up the ISavableStub members that callers use
    ''' when saving. None of them is set here.
    ''' </summary>
    Public Property [ModifyFlag] As ModifyFlag Implements ISavableStub.ModifyFlag
    Public Property [NodeNumber] As Decimal Implements ISavableStub.NodeNumber
    Public Property [ErrorContainer] As ErrorContainer Implements ISavableStub.ErrorContainer

    Public Property [FirstUse] As Boolean
    ''' <summary>
    ''' TypeName fulfils IBaseDTO, which is not listed among the Implements clauses, so it must be
    ''' inherited through one of the implemented interfaces.
    ''' </summary>
    Public Property [TypeName] As String Implements IBaseDTO.TypeName

End Class

End Namespace
