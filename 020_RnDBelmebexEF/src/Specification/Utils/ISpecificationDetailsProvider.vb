' Defines a contract for supplying one specification's identifying values and loading its related
' records and DTOs: info cards and items, a new material with its locations and attributes,
' specification attributes, parameter rows and cells, and spreadsheets. Most lookups take an
' info-card node and an info-item node, so callers address one item within one card.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Specification.Utils
    Public Interface ISpecificationDetailsProvider

        ReadOnly Property Context As Decimal

        ReadOnly Property FrameId As Decimal

        ReadOnly Property FrameVersion As Decimal

        ReadOnly Property SpecificationValue As String

        ReadOnly Property SpecificationVersion As Decimal

        ReadOnly Property SpecificationId As Decimal

        ''' <summary>
        ''' Takes both an info-card id and a node, and returns a single full DTO rather than a list.
        ''' </summary>
        Function GetInfoCardDtoBy(aIcId As Decimal, aIcNode As Decimal) As InfoCardFullDTO

        Function GetInfoCardEntities() As List(Of SpecificationInfoCardRecord)

        Function GetNewMaterial() As RndvMaterial

        Function GetMaterialLocations() As List(Of RndvMaterialLo)

        Function GetMaterialAttributes() As List(Of RndvMaterialAu)

        ''' <summary>
        ''' Uses the same node pair as GetParameterEntitiesOf, narrowed further by a sequence value.
        ''' </summary>
        Function GetParameterCellEntitiesOf(aIcNode As Decimal, aIiNode As Decimal, aPrSeq As Decimal) As List(Of RndvSpIiPpsgCell)

        Function GetParameterEntitiesOf(aIcNode As Decimal, aIiNode As Decimal) As List(Of RndvSpIiPpsgRow)

        Function GetSpecificationAttributeDTOs() As List(Of AttributeDTO)

        Function GetSpecificationAttributeEntities() As List(Of RndvSpAu)

        ''' <summary>
        ''' Global makes the name resolve from the root namespace rather than relative to
        ''' RnD.Belmebex.EF.Specification.
        ''' </summary>
        Function GetSpecificationDTO() As Global.RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO

        Function GetTargetInfoFieldEntities(aIcNode As Decimal) As List(Of SpecificationInfoItemRecord)

        Function SpreadsheetCellEntitiesOf(aIcNode As Decimal, aIiNode As Decimal) As List(Of RndvSpIiSpreadSheetCell)

        ''' <summary>
        ''' Returns one spreadsheet entity per node pair, while SpreadsheetCellEntitiesOf returns a
        ''' list for the same pair.
        ''' </summary>
        Function SpreadsheetEntityOf(aIcNode As Decimal, aIiNode As Decimal) As RndvSpIiSpreadSheet

        ''' <summary>
        ''' Rows and columns are keyed by a single Id instead of the node pair.
        ''' </summary>
        Function SpreadsheetRowsOf(Id As Decimal) As List(Of RndvSpreadSheetOpRow)

        Function SpreadsheetColumnsOf(Id As Decimal) As List(Of RndvSpreadSheetOpColumn)

    End Interface


End Namespace
