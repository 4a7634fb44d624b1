' Describes a formulation grid layout for JSON and XML exchange. It adds the layout's detail rows
' and default calculation formulas to the header fields it inherits.
Imports Newtonsoft.Json
Namespace FWB.Model

    <YAXLib.YAXSerializeAs("FormulationGridLayout")>
    Public Class FormulationLayoutDTO
        Inherits FormulationLayoutHeaderDTO
        ''' <summary>
        ''' The property is typed as IEnumerable, so YAXDeserializeInto names List as the concrete
        ''' type to build when reading XML. Each row is written as a FormulationGridLayoutDetail
        ''' element.
        ''' </summary>
        <YAXLib.YAXCollection(YAXLib.YAXCollectionSerializationTypes.Recursive, EachElementName:="FormulationGridLayoutDetail")>
        <YAXLib.YAXSerializeAs("FormulationGridLayoutDetails")>
        <YAXLib.YAXDeserializeInto(GetType(List(Of FormulationLayoutDetailDTO)))>
        Public Property FormulationGridLayoutDetails As IEnumerable(Of FormulationLayoutDetailDTO)
        ''' <summary>
        ''' Same pattern as the details: XML is read into a List, and each formula goes into a
        ''' LayoutDetailFormula element.
        ''' </summary>
        <YAXLib.YAXCollection(YAXLib.YAXCollectionSerializationTypes.Recursive, EachElementName:="LayoutDetailFormula")>
        <YAXLib.YAXSerializeAs("DefaultCalculationFormulas")>
        <YAXLib.YAXDeserializeInto(GetType(List(Of FormulationLayoutDetailFormulaDTO)))>
        Public Property DefaultCalculationFormulas As IEnumerable(Of FormulationLayoutDetailFormulaDTO)

        <JsonConstructor>
        Public Sub New()

        End Sub

    End Class

End Namespace
