' Holds the definition of one cell in a method layout for binding, validation and XML export. It
' carries the cell's identity, position and window size, display flags, value and unit, linked
' equipment and component, calculation, input source and save target, plus translations and layout
' details. Data-annotation attributes cap string lengths and numeric ranges, and YAXDontSerialize
' keeps the marked properties out of YAXLib XML output. GetIdentifier builds a readable key from
' Method and Cell.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Model

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' This MethodCellDTO is used in locating, locating & Editing Parameter Characteristics, Saving Parameter Values
    ''' </summary>
    ''' ----------------------------------------------------------------------------

    <HasUpshotModel("Validation.MethodCellDefinition")>
    Public Class MethodDefinitionMethodCellDTO
        Inherits BaseDTO
        Implements IHasValues, IDTOWithSequence, IHasPosition, IConfigurationalDTOWithTranslations
#Region "Properties"
        Public Property EquipmentTypes As IEnumerable(Of EquipmentTypeLinkDTO)

        ''' <summary>
        ''' Required, and together with Cell it forms the text that GetIdentifier returns. Like
        ''' CellId, it carries IgnoreCompare.
        ''' </summary>
        <IgnoreCompare>
        <Required>
        <Validation.Attributes.MaxRangeDecimal(12)>
        Public Property Method As Decimal?

        <MaxLength(20)>
        Public Property Cell As String

        <MaxLength(20)>
        Public Property ColumnGroup As String

        <MaxLength(50)>
        Public Property RadioButtonGroup As String

        ''' <summary>
        ''' Required numeric cell identifier, held apart from the Cell text name. It is bounded by
        ''' the same MaxRangeDecimal(12) as Method.
        ''' </summary>
        <IgnoreCompare>
        <Required>
        <Validation.Attributes.MaxRangeDecimal(12)>
        Public Property CellId As Decimal?

        <Validation.Attributes.MaxRangeDecimal(9)>
        Public Property CellNode As Decimal?

        <MaxLength(40)>
        Public Property DisplayTitle As String
        ''' <summary>
        ''' ValueF and ValueS give the IHasValues contract a numeric slot and a text slot. ValueF is
        ''' nullable, so a cell may have no numeric value, and ValueS is capped at 2000 characters.
        ''' </summary>
        Public Property ValueF() As System.Nullable(Of Double) Implements IHasValues.ValueF

        <MaxLength(2000)>
        Public Property ValueS() As String Implements IHasValues.ValueS

        Public Property CellType As CellType
        ''' <summary>
        ''' PositionX and PositionY satisfy IHasPosition and are non-nullable, so a cell always has
        ''' coordinates, defaulting to zero.
        ''' </summary>
        Public Property PositionX As Decimal Implements IHasPosition.PositionX
        Public Property PositionY As Decimal Implements IHasPosition.PositionY

        <MaxLength(1)>
        Public Property Align As String

        ''' <summary>
        ''' WinSizeX and WinSizeY are required but are left out of YAXLib XML serialization, so
        ''' exported XML does not carry them.
        ''' </summary>
        <YAXLib.YAXDontSerialize>
        <Required>
        <Validation.Attributes.MaxRangeIntParser(4)>
        Public Property WinSizeX As Decimal

        <YAXLib.YAXDontSerialize>
        <Required>
        <Validation.Attributes.MaxRangeIntParser(4)>
        Public Property WinSizeY As Decimal
        ''' <summary>
        ''' These flags use ThreeState rather than Boolean, so each can hold a third value besides
        ''' on and off.
        ''' </summary>
        Public Property IsProtected As ThreeState
        Public Property IsMandatory As ThreeState
        Public Property IsHidden As ThreeState
        Public Property InputType As InputType
        Public Property SaveType As SaveType
        Public Property UseParentParameterAsComponent As ThreeState


        ''' <summary>
        ''' Unit and Format complete the IHasValues contract alongside ValueF and ValueS.
        ''' </summary>
        Public Property Unit As String Implements IHasValues.Unit
        Public Property Format As String Implements IHasValues.Format

        <Validation.Attributes.MaxRangeDecimal(12)>
        Public Property Equipment As Decimal?

        <Validation.Attributes.MaxRangeDecimal(12, 4)>
        Public Property Equipment_Version As Decimal?

        <Validation.Attributes.MaxRangeDecimal(12, 4)>
        Public Property EquipmentType As String

        <Validation.Attributes.MaxRangeDecimal(12)>
        Public Property Component As Decimal?

        <Validation.Attributes.MaxRangeDecimal(12)>
        Public Property Dilution As Decimal?

        <MaxLength(1)>
        Public Property CalculationType As String
        <MaxLength(2000)>
        Public Property CalculationFormula As String

        ''' <summary>
        ''' MaxX and MaxY are required, limited by MaxRangeDecimal(3), and excluded from XML
        ''' serialization, like the window sizes.
        ''' </summary>
        <YAXLib.YAXDontSerialize>
        <Required>
        <Validation.Attributes.MaxRangeDecimal(3)>
        Public Property MaxX As Decimal

        <YAXLib.YAXDontSerialize>
        <Required>
        <Validation.Attributes.MaxRangeDecimal(3)>
        Public Property MaxY As Decimal

        <MaxLength(1)>
        Public Property MultiSelected As String

        ''' <summary>
        ''' IsOutput and IsInput are plain Booleans that are not serialized, so XML output does not
        ''' carry their values.
        ''' </summary>
        <YAXLib.YAXDontSerialize>
        Public Property IsOutput As Boolean

        <YAXLib.YAXDontSerialize>
        Public Property IsInput As Boolean

        Public Property ValueList As ValueList(Of ValueListBaseDTO)

        <Validation.Attributes.MaxRangeDecimal(12, 4)>
        Public Property Version As Decimal?
        ''' <summary>
        ''' Sequence implements IDTOWithSequence and is nullable, so a cell may have no sequence
        ''' value.
        ''' </summary>
        Public Property Sequence As Decimal? Implements IDTOWithSequence.Sequence
        Public Property SpinInformation As SpinSpecificInformationDTO
        Public Property InputIdentifier As InputOutputIdentifierDTO
        Public Property OutputIdentifier As InputOutputIdentifierDTO
        Public Property LookUpPtr As LookUpPtrMTCELL
        Public Property SqlValue As String
        ''' <summary>
        ''' Each Input property pairs an identifier with its version for PP, PR and MT, and
        ''' InputSource is held as text. The Save group repeats that shape for the save target and
        ''' adds SaveID plus the result, unit, method and parameter column numbers.
        ''' </summary>
        Public Property InputPP As Decimal?
        Public Property InputPPVersion As Decimal?
        Public Property InputPR As Decimal?
        Public Property InputPRVersion As Decimal?
        Public Property InputMT As Decimal?
        Public Property InputMTVersion As Decimal?
        Public Property InputSource As String
        Public Property SavePP As Decimal?
        Public Property SavePPVersion As Decimal?
        Public Property SavePR As Decimal?
        Public Property SavePRVersion As Decimal?
        Public Property SaveMT As Decimal?
        Public Property SaveMTVersion As Decimal?
        Public Property SaveID As String
        Public Property SaveResultColumn As Decimal?
        Public Property SaveUnitColumn As Decimal?
        Public Property SaveMethodColumn As Decimal?
        Public Property SaveParameterColumn As Decimal?
        Public Property SaveColumnHasHeader As String

        <MaxLength(1)>
        Public Property CreateNew As String

        Public Property ValidationFunction As String
        Public Property PostActionFunction As String
        Public Property SpreadSheet As SpreadSheet.SpreadSheetDTO
        Public Property CommentRequired As NullableBool
        ''' <summary>
        ''' Translations and LocalizableProperties implement IConfigurationalDTOWithTranslations,
        ''' pairing each localizable property key with its translated entries.
        ''' </summary>
        Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties
        Public Property LayoutId As Decimal?
        Public Property LayoutDetails As IEnumerable(Of LayoutDetailDTO)
        Public Property DocumentHeaders As List(Of DocumentHeaderDTO)

#End Region

        ''' <summary>
        ''' Overrides the BaseDTO identifier with a text key. For example, Method 5 and Cell "A1"
        ''' give "MT: 5 Cell: A1.", while a Method of Nothing formats as empty and gives "MT:  Cell:
        ''' A1.".
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return String.Format("MT: {0} Cell: {1}.", Method, Cell)
        End Function
    End Class
End Namespace
