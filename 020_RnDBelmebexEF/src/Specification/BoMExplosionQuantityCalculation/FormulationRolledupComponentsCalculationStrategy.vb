' Builds one merged, flattened component list for a formulation material by rolling up each child
' material's component list, weighted by that child's relative quantity. Each child's list is
' turned into a tree, scaled to absolute quantities and merged into a single tree. After the loop
' that tree is flattened, resequenced and formatted with the quantity format passed to the
' constructor.
Imports System.Globalization
Imports RnD.BusinessLayer.EF.CalculationStrategy
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Belmebex.EF.ComponentList
Imports RnD.Model.EF

Namespace Specification.BoMExplosionQuantityCalculation

    Public Class FormulationRolledupComponentsCalculationStrategy
        Inherits PreorderQuantityCalculationStrategy

        ''' <summary>
        ''' The tree keeps its contents between calls, so calling BuildForLevel again on the same
        ''' instance adds to the components merged earlier.
        ''' </summary>
        Private Property lMergedComponents As ComponentTreeNode
        Private Property lComponentListTree As ComponentListTree

        Public Sub New(aSession As ISession(Of RnDConnection), Optional aQuantityFormat As String = "F.3")
            MyBase.New(aSession, aQuantityFormat)
            lMergedComponents = New ComponentTreeNode()
            lComponentListTree = New ComponentListTree(aSession, True, False)
        End Sub

        ''' <summary>
        ''' The children's relative quantities are read as grams of a 100 g reference. For example,
        ''' a child at 25 is compared as 25 g against 100 g.
        ''' </summary>
        Public Function BuildForLevel(aMaterial As FormulationMaterialDTO) As List(Of ComponentFullDTO)
            Dim lOneHundredGram = New QuantityDTO() With {.Value = 100, .Unit = "g"}
            For Each lChildMaterial In aMaterial.Children
                'Safety check: To support existing data, there can be either Components OR RolledupComponents on a material.
                Dim lComponents As List(Of ComponentFullDTO)
                Dim lRollupContribution As QuantityDTO
                ' A material carries either Components or RolledupComponents. Components win when
                ' present, so rolled-up data is used only when the direct list is empty.
                If lChildMaterial.Components.Any Then
                    lComponents = CustomMapper.Map(lChildMaterial.Components, New List(Of ComponentFullDTO))
                Else
                    lComponents = CustomMapper.Map(lChildMaterial.RolledupComponents, New List(Of ComponentFullDTO))
                End If

                lRollupContribution = New QuantityDTO()
                ' If the value is a string, the invariant culture makes it parse with a period as
                ' the decimal separator, whatever the thread culture is.
                lRollupContribution.Value = Convert.ToDecimal(lChildMaterial.RelativeQuantity, CultureInfo.InvariantCulture)
                lRollupContribution.Unit = "g"

                Dim lIntermediatePercentage As Decimal? = GetProportion(lRollupContribution, lOneHundredGram)
                ' The loop-local tree has the same name as the property, so Me. is needed to reach
                ' the shared helper and the merged tree.
                Dim lComponentListTree = Me.lComponentListTree.FromComponentFlatList(lComponents)
                Me.lComponentListTree.CalculateAbsoluteQuantities(lComponentListTree, lIntermediatePercentage)
                Me.lComponentListTree.MergeLevel(lMergedComponents, lComponentListTree, False)
            Next

            ' The loop-local variable is out of scope here, so this name refers to the property
            ' again.
            Dim lComponentsDTO = lComponentListTree.ToComponentFlatList(lMergedComponents, True)
            lComponentListTree.Resequence(lComponentsDTO)
            lComponentListTree.Format(lComponentsDTO, QuantityFormat)
            Return lComponentsDTO

        End Function
    End Class

End Namespace
