Imports RnD.BusinessLayer.EF.CalculationStrategy
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Belmebex.EF.ComponentList

Namespace Specification.BoMExplosionQuantityCalculation
''' <summary>
''' Calculates the quantity for the declared components of an explosion item of a BoM Explosion
''' </summary>
Public Class ComponentQuantityCalculationStrategy
    Inherits BasePreorderQuantityCalculationStrategy

    ''' <summary>
    ''' Config that holds all the information for declaring the components for a bom item
    ''' </summary>
    Protected mConfiguration As IComponentDeclarationConfiguration

    ''' <summary>
    ''' Holder for linked spec
    ''' </summary>
    Protected mSpecification As Specification
    ''' <summary>
    ''' Common function for change component list
    ''' </summary>
    Protected mComponentListTree As ComponentListTree

    ''' <summary>
    ''' Accumulates the declared components of every item merged so far. It starts as an empty node
    ''' and is never reset, so results build up across all items this instance processes.
    ''' </summary>
    Protected mMergedComponents As ComponentTreeNode

    ''' <summary>
    ''' aConfiguration must not be Nothing, because its Format is read before anything else runs.
    ''' </summary>
    Public Sub New(aSession As ISession(Of RnDConnection), aConfiguration As IComponentDeclarationConfiguration)
        MyBase.New(aSession, aConfiguration.Format)

        mConfiguration = aConfiguration
        mMergedComponents = New ComponentTreeNode()
        mComponentListTree = New ComponentListTree(aSession, True, False)
    End Sub

    ''' <summary>
    ''' Flattens the merged tree and turns off every percentage flag on each entry. Resequencing is
    ''' optional, but formatting always happens, and Resequence runs before Format.
    ''' </summary>
    Public Function GetMergedComponents(Optional aResequence As Boolean = True) As List(Of ComponentFullDTO)
        Dim lComponents = mComponentListTree.ToComponentFlatList(mMergedComponents, True)

        For Each x In lComponents
            x.ShowPercent = NullableBool.No
            x.ShowGroupPercent = NullableBool.No
            x.ShowFunctionPercent = NullableBool.No
        Next

        If aResequence Then mComponentListTree.Resequence(lComponents)
        mComponentListTree.Format(lComponents, QuantityFormat)

        Return lComponents
    End Function

    Protected Overrides Function ExecuteExplosionItemActions(aBomExplosionItem As BillOfMaterialExplosionItemDTO, aItemType As ExplosionItemType,
                                                             aExplosionQuantity As QuantityDTO, aContributionOfItem As Decimal?) As ItemActionResult

        If ShouldConsiderComponents(aBomExplosionItem, aItemType) Then

            ' Only the first component-list info field of the item's spec is used.
            ' ComponentSpVersion.Value throws if the item has no version.
            Dim lComponentListInfoField = Specification.GetSpecificationInfoFieldsOfTypeComponentListLazy(aBomExplosionItem.ComponentSp, aBomExplosionItem.ComponentSpVersion.Value).ToList.FirstOrDefault

            ' An item without a component list adds nothing and the walk goes on.
            If lComponentListInfoField Is Nothing Then Return ItemActionResult.Continue

            ' Merge component list to calculated component list
            MergeComponentList(lComponentListInfoField, aContributionOfItem)

            'if CompListLevel = Intermediate, subdeep when it has components with an own component list
            If mConfiguration.ComponentLevel = ComponentLevel.Intermediate AndAlso lComponentListInfoField.ComponentList.Components.Any Then
                ' Any counts all components of the list, declared or not, so a list holding only
                ' undeclared components still descends. Finish level never descends from here.
                Return ItemActionResult.SubDeep
            End If

        End If

        'Component addition is not depending on the quantity.
        Return ItemActionResult.Continue

    End Function

    ''' <summary>
    ''' Keeps only Declared components, scales them by the item's contribution and merges them into
    ''' mMergedComponents with allergen merging on. The steps run in a fixed order: update, build
    ''' the tree, scale, then merge.
    ''' </summary>
    Protected Sub MergeComponentList(aComponentListInfoField As InfoFieldFullDTO, aContributionOfItem As Decimal?)
        'Do the change of component list for the complete component list
        Dim lDeclaredComponents As List(Of ComponentFullDTO) = aComponentListInfoField.ComponentList.Components.Where(Function(x) x.Declared).ToList()
        mComponentListTree.UpdateComponents(lDeclaredComponents)
        Dim lDeclaredComponentlistTree As ComponentTreeNode = mComponentListTree.FromComponentFlatList(lDeclaredComponents)
        mComponentListTree.CalculateAbsoluteQuantities(lDeclaredComponentlistTree, aContributionOfItem)
        mComponentListTree.MergeLevel(mMergedComponents, lDeclaredComponentlistTree, True)
    End Sub

    ''' <summary>
    ''' Runs the same steps as the other overload, but merges into aMergeWith and lets the caller
    ''' turn allergen merging off.
    ''' </summary>
    Protected Sub MergeComponentList(aComponentList As ComponentListFullDTO, aContributionOfItem As Decimal?, aMergeWith As ComponentTreeNode, Optional aMergeAllergens As Boolean = True)
        'Do the change of component list for the complete component list
        Dim lDeclaredComponents As List(Of ComponentFullDTO) = aComponentList.Components.Where(Function(x) x.Declared).ToList()
        mComponentListTree.UpdateComponents(lDeclaredComponents)
        Dim lDeclaredComponentlistTree As ComponentTreeNode = mComponentListTree.FromComponentFlatList(lDeclaredComponents)
        mComponentListTree.CalculateAbsoluteQuantities(lDeclaredComponentlistTree, aContributionOfItem)
        mComponentListTree.MergeLevel(aMergeWith, lDeclaredComponentlistTree, aMergeAllergens)
    End Sub

    ''' <summary>
    ''' Ingredient level takes every item whose spec differs from the header spec, whatever its
    ''' type, so the header itself is skipped. Any other level returns False.
    ''' </summary>
    Protected Function ShouldConsiderComponents(aBomExplosionItem As BillOfMaterialExplosionItemDTO, aItemType As ExplosionItemType) As Boolean
        ' Finish and Intermediate apply the same test: only the Self item, and only if its spec
        ' version is relevant to regulatory roll-up. AndAlso keeps ComponentSpVersion.Value from
        ' being read for other item types.
        If mConfiguration.ComponentLevel = ComponentLevel.Finished Then
            'Only if on header level the spec is in the product specifications
            Return (aItemType = ExplosionItemType.Self AndAlso
                (mConfiguration.IsRelevantToRegulatoryRollUp(aBomExplosionItem.ComponentSp, aBomExplosionItem.ComponentSpVersion.Value)))
        ElseIf mConfiguration.ComponentLevel = ComponentLevel.Intermediate Then
            'Only if linked spec of item is product specification
            Return (aItemType = ExplosionItemType.Self AndAlso
                (mConfiguration.IsRelevantToRegulatoryRollUp(aBomExplosionItem.ComponentSp, aBomExplosionItem.ComponentSpVersion.Value)))
        ElseIf mConfiguration.ComponentLevel = ComponentLevel.Ingredient Then
            'Only for components of the product specifications
            Return aBomExplosionItem.ComponentSp <> mConfiguration.SpecificationHeader.ID.Value
        Else
            Return False
        End If
    End Function

    Protected ReadOnly Property Specification As Specification
        Get
            ' Created on first use and reused afterwards.
            If mSpecification Is Nothing Then mSpecification = New Specification(Session)
            Return mSpecification
        End Get
    End Property
End Class
End Namespace
