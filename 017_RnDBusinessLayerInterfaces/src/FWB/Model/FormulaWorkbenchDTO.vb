' Groups the data for one formula workbench request: a formulation material with its grid layouts,
' favorites, component details and BOM header. Two further classes pair workbench or material data
' with calculation results. On the layout and favorite collections, the YAXLib attributes write
' each item under its own element name and deserialize into a concrete List, because the declared
' type is an IEnumerable interface.
Namespace FWB.Model
    ''' <summary>
    ''' Holds materials, their Formulation grid layouts, their formulation favorites, their formulation component details and their Formulation Bom Header.
    ''' </summary>
    <YAXLib.YAXSerializeAs("FormulaWorkbench")>
    Public Class FormulaWorkbenchDTO
        Inherits Global.RnD.Common.Interfaces.BaseDTO
        Public Property RequestId As Decimal
        Public Property FormulationMaterial As FormulationMaterialDTO

        <YAXLib.YAXCollection(YAXLib.YAXCollectionSerializationTypes.Recursive, EachElementName:="FormulationGridLayout")>
        <YAXLib.YAXDeserializeInto(GetType(List(Of FormulationLayoutDTO)))>
        Public Property FormulationGridLayouts As IEnumerable(Of FormulationLayoutDTO)

        <YAXLib.YAXCollection(YAXLib.YAXCollectionSerializationTypes.Recursive, EachElementName:="FormulationFavorite")>
        <YAXLib.YAXDeserializeInto(GetType(List(Of FormulationFavoriteDTO)))>
        Public Property FormulationFavorites As IEnumerable(Of FormulationFavoriteDTO)

        Public Property FormulationComponentDetails As IEnumerable(Of FormulationComponentDetailsDTO)

        Public Property FormulationBomHeader As FormulationBomHeaderDTO
    End Class

    ''' <summary>
    ''' Pairs a workbench with a set of calculation results; unlike FormulaWorkbenchDTO it does not
    ''' inherit BaseDTO.
    ''' </summary>
    Public Class FormulaWorkbenchWithResultsDTO
        Public Property FormulaWorkbench As FormulaWorkbenchDTO
        Public Property CalculationResults As FwbCalculationsResultsDTO
    End Class

    ''' <summary>
    ''' Holds the same request id, material and component details as the workbench, but carries
    ''' calculation results in place of layouts, favorites and the BOM header.
    ''' </summary>
    Public Class FormulaWorkbenchIntermediateDTO
        Public Property RequestId As Decimal

        Public Property Material As FormulationMaterialDTO

        Public Property CalculationResults As FwbCalculationsResultsDTO

        Public Property FormulationComponentDetails As IEnumerable(Of FormulationComponentDetailsDTO)
    End Class
End Namespace
