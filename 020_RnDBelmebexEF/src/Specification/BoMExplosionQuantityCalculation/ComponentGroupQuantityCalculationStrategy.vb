' Computes grouped component lists for a bill-of-materials explosion. Each child item's
' contribution is turned into a percentage of its siblings' total, components are rolled up level
' by level into intermediate trees, and items carrying a GroupBy object get their own group node
' in the merged tree. LoadComponents has to run first, because ComputeIntermediateComponents reads
' the Declared flag from each item's loaded Components. GetGroupedComponents then runs the steps
' in order: rollup, merge into mMergedComponents, grouping, group totals, and the after-grouping
' hook. An optional custom function can rewrite component lists and quantities during rollup;
' mRollupChildIndexes carries child positions from the rollup to the methods that apply those
' changes, and failures in the custom code are logged without stopping the calculation.
Imports AutoMapper
Imports RnD.Belmebex.EF.Specification
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Extensions
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specification
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.SearchFilter
Imports LorriVio.Logger
Imports Force.DeepCloner

Namespace Specification.BoMExplosionQuantityCalculation

  ''' <summary>
  ''' Uses the base strategy's tree helpers and shared state (mComponentListTree, mMergedComponents,
  ''' mConfiguration) and overrides two of its steps: rounding of explosion item quantities and the
  ''' sum of sibling contributions.
  ''' </summary>
  Public Class ComponentGroupQuantityCalculationStrategy
    Inherits ComponentQuantityCalculationStrategy

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(ComponentGroupQuantityCalculationStrategy))
    ''' <summary>
    ''' Name passed to the custom function resolver and repeated in each failure log message below.
    ''' </summary>
    Private Const CF_NAME As String = "ComponentDeclarationGroupOperations"

    ''' <summary>
    ''' Backing field of CustomFunction; stays Nothing while the resolver finds nothing under
    ''' CF_NAME.
    ''' </summary>
    Private mCustomFunction As IComponentDeclarationGroupOperations
    ''' <summary>
    ''' Backing field of Attributes, created on first use and then kept for the life of this
    ''' instance.
    ''' </summary>
    Private mAttributes As RnD.Belmebex.EF.Component.ComponentAttributes
    ''' <summary>
    ''' Maps the GUID of each intermediate or current-level list to the index of its child in the
    ''' parent's ChildItems. It is set just before the OnIntermediateRollup hook at each recursion
    ''' level, so the update methods running inside that hook see the map of the level they are
    ''' changing.
    ''' </summary>
    Private mRollupChildIndexes As Dictionary(Of String, Integer)

    Private ReadOnly Property CustomFunction() As IComponentDeclarationGroupOperations
      Get
        ' A missing function leaves the field Nothing, so the resolver is asked again, and the
        ' warning logged again, on every access until one is found.
        If mCustomFunction Is Nothing Then
          mCustomFunction = Session.CustomFunctionResolver.GetCustomFunction(Of IComponentDeclarationGroupOperations)(CF_NAME)

          If mCustomFunction Is Nothing Then
            Log.Warn("Custom function of type IComponentDeclarationGroupOperations not found.")
          End If
        End If

        Return mCustomFunction
      End Get
    End Property

    Private ReadOnly Property Attributes() As RnD.Belmebex.EF.Component.ComponentAttributes
      Get
        If mAttributes Is Nothing Then
          mAttributes = New Component.ComponentAttributes(Session)
        End If

        Return mAttributes
      End Get
    End Property

    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), ByVal aConfiguration As BusinessLayer.Interfaces.Belmebex.BillOfMaterial.IComponentDeclarationConfiguration)
      MyBase.New(aSession, aConfiguration)
    End Sub

    <Log>
    Protected Overrides Function ExecuteExplosionItemActions(aBomExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aItemType As ExplosionItemType, ByVal aExplosionQuantity As QuantityDTO, ByVal aContributionOfItem As Decimal?) As ItemActionResult
      ' Rounds to six decimal places, and a missing quantity becomes 0. Math.Round on a Decimal
      ' rounds midpoints to even, so 1.2345675 becomes 1.234568 and 1.2345665 becomes 1.234566.
      aBomExplosionItem.Quantity = Math.Round(aBomExplosionItem.Quantity.GetValueOrDefault(), 6)
      ' The display string is built from the rounded value using the base strategy's
      ' QuantityFormat.
      aBomExplosionItem.StringQuantity = ValueFormatter.FormatResult(aBomExplosionItem.Quantity, Nothing, QuantityFormat).StringValue

      Return ItemActionResult.None
    End Function

    <Log>
    Public Sub LoadComponents(ByVal aExplosion As BillOfMaterialExplosionItemDTO, ByVal aComponentLevel As ComponentLevel, Optional ByVal aFormat As String = Nothing)
      'LoadComponents function is used for loading the components of the BomExplosionitem 
      'LoadComponents function will recursively call itself until there are no BomExplosionItems
      'If no component groups are linked into BOM then the quantity for components and component groups is same but ComponentGroups in components collection has a Group by object.

      For Each item As BillOfMaterialExplosionItemDTO In aExplosion.Items
        ' Components are fetched only for items the base strategy says should contribute
        ' components; other items are not assigned here.
        If ShouldConsiderComponents(item, GetItemType(item)) Then
          ' Loads the component rows stored for the item's specification and version and maps them
          ' to full DTOs. ComponentSpVersion is read with .Value, so the item needs a version
          ' here.
          item.Components = Session.Context.RndvSpIiComp.Where(Function(c) c.SP = item.ComponentSp AndAlso c.SP_VERSION = item.ComponentSpVersion.Value).
                                                          Select(CustomMapper.RndvSpIiComp_HeaderInfoToFullDto).ToList()

          'For updating the StringQuantity for the components of the explosion item
          For Each component As ComponentFullDTO In item.Components
            ' A component without a quantity gets an empty string rather than a formatted zero.
            If component.Quantity.HasValue Then
              component.StringQuantity = ValueFormatter.FormatResult(component.Quantity.Value, Nothing, aFormat).StringValue
            Else
              component.StringQuantity = String.Empty
            End If
          Next
        End If

        'For recursively calling LoadComponents function until there are no more BomExplosionItems
        If mConfiguration.ComponentLevel = ComponentLevel.AllLevels Then
          ' AllLevels descends into every item. With FirstLevelOnly the walk goes below an item
          ' only when that item got no components, so the first level that declares components
          ' ends its branch. The decision reads mConfiguration, and aComponentLevel is only passed
          ' along.
          LoadComponents(item, aComponentLevel, aFormat)
        ElseIf mConfiguration.ComponentLevel = ComponentLevel.FirstLevelOnly AndAlso item.Components.Count = 0 Then
          LoadComponents(item, aComponentLevel, aFormat)
        End If
      Next
    End Sub

    ''' <summary>
    ''' aResequence is handed to GetMergedComponents, and aInfoCard is passed to every custom hook
    ''' reached from here.
    ''' </summary>
    <Log>
    Public Function GetGroupedComponents(ByVal aBomExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aUnit As String, Optional ByVal aResequence As Boolean = True, Optional aInfoCard As InfoCardFullDTO = Nothing) As List(Of ComponentFullDTO)
      'Creating a BomItemWithRolledupComponents for internediate BomExplosionItem
      Dim parent As BomItemWithRolledupComponents = New BomItemWithRolledupComponents(aBomExplosionItem)

      ' Fills parent.Intermediate and parent.ChildItems recursively; the children's own trees are
      ' kept there for the grouping pass below.
      ComputeIntermediateComponents(parent, aUnit, aInfoCard)

      ' A deep copy is merged so that the grouping pass, which adds group nodes to
      ' mMergedComponents and subtracts from it, leaves parent.Intermediate unchanged.
      mComponentListTree.MergeLevel(mMergedComponents, parent.Intermediate.DeepClone(), True)

      'Recursively calling the GroupComponents function for ICM grouping
      GroupComponents(parent, mMergedComponents)

      'Computing group quantities
      ComputeGroupQuantities(mMergedComponents)

      ' At this point each group node holds the sum of its children, and the children hold their
      ' share of it in percent.
      Dim result As List(Of ComponentFullDTO) = GetMergedComponents(aResequence)

      'The after component grouping hook is invoked at the component level only and the results are the component list values only
      If CustomFunction IsNot Nothing Then
        ' If the hook throws, the error is logged and result keeps the list built above, because
        ' result is assigned only when the call returns.
        Try
          Using scope As New CustomCodeStopwatchScope(Session, CustomFunction)
            Dim components = New ComponentListFullDTO() With
                            {
                                .Components = result,
                                .Format = mConfiguration.Format
                            }

            ' The hook receives the flat list with the configured format, and its return value
            ' replaces the result entirely.
            result = Session.CustomizationObjectFactory.API.SpecificationComponent.ExecuteAfterComponentsGrouping(components, CustomFunction, aInfoCard)
          End Using
        Catch ex As Exception
          Log.Error(String.Format("Custom function invocation '{0}' of type '{1}' failed!", CF_NAME, GetType(IComponentDeclarationGroupOperations).Name), ex)
        End Try
      End If
      Return result
    End Function

    ''' <summary>
    ''' Moves each grouped child's rolled-up tree out of its parent group and into the node of its
    ''' GroupBy object. It walks the ChildItems built by ComputeIntermediateComponents.
    ''' </summary>
    <Log>
    Private Sub GroupComponents(ByVal aParent As BomItemWithRolledupComponents, aParentGroup As ComponentList.ComponentTreeNode)
      'Checking whether the explosion item is grouped or not with group by paremeter 
      For Each child In aParent.ChildItems
        Dim item = child.BomItem

        ' Only items with GroupBy create or join a group node. Other items pass the current group
        ' down, so a grouped item deeper in the tree lands under the node of its nearest grouped
        ' ancestor, or under the root.
        If item.GroupBy IsNot Nothing Then
          ' Siblings whose GroupBy has the same ID share one group node: an existing child of the
          ' current group is reused instead of adding a second one.
          Dim groupComponentNode = If(aParentGroup Is Nothing, Nothing, aParentGroup.Childs.FirstOrDefault(Function(x) x.Data.ID.Value = item.GroupBy.ID.Value))

          If groupComponentNode Is Nothing Then
            Dim groupDTO = item.GroupBy

            ' A new group node gets the full attribute set for its ID and version, and a fresh
            ' identifier from the same sequence used for component rows.
            groupDTO.Attributes = Attributes.GetFull(groupDTO.ID, groupDTO.ObjectVersion)
            groupDTO.Identifier = SequenceGenerator.GetSequence(Of RndvSpIiComp)()
            ' If the parent node has no Data, the null-conditional leaves ParentIdentifier as
            ' Nothing.
            groupDTO.ParentIdentifier = aParentGroup?.Data?.Identifier
            groupComponentNode = New ComponentList.ComponentTreeNode(groupDTO, True, True)

            aParentGroup.AddGroup(groupComponentNode)
          End If

          ' Merge and subtraction work on a copy, not on child.Intermediate itself.
          Dim mergeTreeGroupClone As ComponentList.ComponentTreeNode = child.Intermediate.DeepClone()

          'Merging
          mComponentListTree.MergeLevel(groupComponentNode, mergeTreeGroupClone, True)

          ' What was just added to the group node is taken out of the parent group. A child with
          ' no children of its own passes its contribution, for example 15. A child that has
          ' children passes 100.
          mComponentListTree.SubstractLevel(aParentGroup, mergeTreeGroupClone, If(child.ChildItems.Count = 0, child.Contribution, 100), mConfiguration.Format)

          'Recursively calling the function for the sub items
          GroupComponents(child, groupComponentNode)
        Else
          'Recursively calling the function for the sub items
          GroupComponents(child, aParentGroup)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Prunes children whose own quantity and whole subtree are zero; it is used on lists marked
    ''' UsedAsGroup.
    ''' </summary>
    <Log>
    Private Sub CleanupAfterGrouping(aComponentTreeNode As ComponentList.ComponentTreeNode)
      'Iterating the component tree backward and removing the components where quantity is zero
      If aComponentTreeNode.Childs.Count > 0 Then
        ' Walks the children from last to first so that RemoveAt does not shift positions that are
        ' still to be visited.
        Dim childCount As Integer = aComponentTreeNode.Childs.Count - 1
        For index As Integer = childCount To 0 Step -1

          Dim child = aComponentTreeNode.Childs(index)

          Dim isShouldRemoveComponentAndItsChilds As Boolean = False

          ' If Data is Nothing, the comparison yields Nothing, which If treats as False, so such a
          ' node is kept and only cleaned below.
          If child.Data?.Quantity = 0 Then
            ' Example: a child at 0 with children at 0 and 2 is kept, and the recursion below then
            ' removes its zero child if nothing under that child is non-zero.
            If TreeHasValueZero(child) Then
              aComponentTreeNode.Childs.RemoveAt(index)
              isShouldRemoveComponentAndItsChilds = True
            End If
          End If

          ' Removed children are not descended into; kept ones are cleaned recursively.
          If Not isShouldRemoveComponentAndItsChilds Then
            'checking recursively until there is no data
            CleanupAfterGrouping(child)
          End If
        Next
      End If
    End Sub

    <Log>
    Private Function TreeHasValueZero(aComponentTreeNode As ComponentList.ComponentTreeNode) As Boolean
      ' Returns True when every descendant that has data is at quantity 0, and True for a node
      ' with no children. A node without data is ignored together with everything below it.
      For Each child As ComponentList.ComponentTreeNode In aComponentTreeNode.Childs
        If child.Data IsNot Nothing Then
          If child.Data.Quantity = 0 Then
            Dim result As Boolean = TreeHasValueZero(child)

            If Not result Then
              Return False
            End If
          Else
            Return False
          End If
        End If
      Next

      Return True
    End Function

    'Calculating sum of all the bom items 
    <Log>
    Protected Overrides Function GetSumOfBomItems(aItems As List(Of BillOfMaterialExplosionItemDTO), ByVal aExplotionUnit As String) As Decimal
      ' Adds up the base strategy's contribution quantity of each item in the given unit. An empty
      ' list gives 0, and callers use this total as the denominator of percentage shares.
      Dim sumOfBomItems As Decimal = 0

      For Each item In aItems
        Dim itemContribution As Decimal
        itemContribution = GetContributionQuantity(item, aExplotionUnit)

        sumOfBomItems = sumOfBomItems + itemContribution
      Next

      Return sumOfBomItems
    End Function

    <Log>
    Private Sub ComputeGroupQuantities(ByVal aComponent As ComponentList.ComponentTreeNode)
      ' Children are processed first, so a nested group's total is ready before its parent group
      ' sums it.
      For Each component As ComponentList.ComponentTreeNode In aComponent.Childs
        ComputeGroupQuantities(component)
      Next

      If aComponent.IsGroup Then
        ' The group's quantity becomes the sum of its direct children; for example, children at 2
        ' and 6 give 8.
        aComponent.Data.Quantity = aComponent.Childs.Sum(Function(x) x.Data.Quantity)

        ' A nested group keeps its absolute total until its own parent group converts it to a
        ' percentage here.
        UpdateAbsoluteQuantities(aComponent)
      End If
    End Sub

    <Log>
    Private Sub UpdateAbsoluteQuantities(aComponent As ComponentList.ComponentTreeNode)
      ' A zero total leaves the children unchanged and without AbsoluteQuantity, so there is no
      ' division by zero.
      If aComponent.Data.Quantity <> 0 Then
        For Each item As ComponentList.ComponentTreeNode In aComponent.Childs
          ' Keeps the absolute value and replaces Quantity with the share of the group in percent:
          ' 2 and 6 in a group of 8 become 25 and 75.
          item.Data.AbsoluteQuantity = item.Data.Quantity
          item.Data.Quantity = (item.Data.Quantity * 100) / aComponent.Data.Quantity
        Next
      End If
    End Sub

    ''' <summary>
    ''' Walks the explosion items directly, without intermediate trees. It creates or reuses group
    ''' nodes for items with GroupBy, and merges the component lists of other items into the current
    ''' group with their percentage share of siblings.
    ''' </summary>
    <Log>
    Private Sub GroupComponents(ByVal aBomExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aParentGroup As ComponentList.ComponentTreeNode, aUnit As String)
      ' Each item's share below is its contribution over this sibling total, in percent.
      Dim sumOfChildBomItems = GetSumOfBomItems(aBomExplosionItem.Items, aUnit)

      'Checking whether the explosion item has sub bom explosion items 
      For Each item In aBomExplosionItem.Items
        'Checking whether the explosion item is grouped or not with group by paremeter 
        If item.GroupBy IsNot Nothing Then
          Dim groupComponentNode = If(aParentGroup Is Nothing, Nothing, aParentGroup.Childs.FirstOrDefault(Function(x) x.Data.ID.Value = item.GroupBy.ID.Value))

          ' An existing group is reused, and the walk continues inside it.
          If groupComponentNode IsNot Nothing Then
            'Recursively calling the function for the sub items
            GroupComponents(item, groupComponentNode, aUnit)
          Else

            Dim groupDTO = item.GroupBy

            ' Unlike the other overload, this new group node gets no attributes loaded.
            groupDTO.Identifier = SequenceGenerator.GetSequence(Of RndvSpIiComp)()
            groupDTO.ParentIdentifier = aParentGroup?.Data?.Identifier
            groupComponentNode = New ComponentList.ComponentTreeNode(groupDTO, True, True)

            aParentGroup.AddGroup(groupComponentNode)

            'Recursively calling the function for the sub items
            GroupComponents(item, groupComponentNode, aUnit)
          End If
        Else
          If ShouldConsiderComponents(item, GetItemType(item)) Then
            ' Uses the first component-list info field of the item's specification and version, if
            ' there is one.
            Dim componentListField As InfoFieldFullDTO = Specification.GetSpecificationInfoFieldsOfTypeComponentListLazy(item.ComponentSp, item.ComponentSpVersion.Value).FirstOrDefault()
            Dim isLoadChildItems As Boolean = False

            If componentListField IsNot Nothing Then
              Dim explosionContribution = GetContributionQuantity(item, aUnit)

              ' Example: siblings contributing 30 and 70 give a total of 100, so this item's share
              ' is 30.
              Dim contributionOfItem As Decimal = (explosionContribution * 100) / sumOfChildBomItems

              MergeComponentList(componentListField.ComponentList, contributionOfItem, aParentGroup, True)

              ' With FirstLevelOnly, an item whose list has components ends the walk on its
              ' branch; otherwise the walk continues into its sub-items.
              If mConfiguration.ComponentLevel = ComponentLevel.FirstLevelOnly AndAlso componentListField.ComponentList.Components.Any() Then
                isLoadChildItems = True
              End If
            End If

            If Not isLoadChildItems Then
              'Recursively calling the function for the sub items
              GroupComponents(item, aParentGroup, aUnit)
            End If
          Else
            'Recursively calling the function for the sub items
            GroupComponents(item, aParentGroup, aUnit)
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' Builds the rolled-up component tree of aParent from its children, recursing through
    ''' sub-BOMs, then stores it on aParent.Intermediate and returns it. Along the way each child
    ''' gets an entry in aParent.ChildItems with its own tree and contribution, which the grouping
    ''' pass uses later.
    ''' </summary>
    Private Function ComputeIntermediateComponents(ByVal aParent As BomItemWithRolledupComponents, ByVal aUnit As String, aInfoCard As InfoCardFullDTO) As ComponentList.ComponentTreeNode
      ' intermediatesList gets one entry per child that is recursed into; currentLevelComponents
      ' gets one per child that has a component-list info field.
      Dim intermediatesList As New List(Of IntermediateList)
      Dim currentLevelComponents As New List(Of ComponentsList)
      'Function calculateing Intermediates
      Dim sumOfChildBomItems As Decimal = GetSumOfBomItems(aParent.BomItem.Items, aUnit)

      For Each childItem In aParent.BomItem.Items
        Dim explosionQuantity As Decimal = GetContributionQuantity(childItem, aUnit)
        ' The child's share among siblings in percent, or 0 if the siblings sum to 0, is then
        ' scaled by the parent's contribution. Example: siblings at 30 and 70 with a parent
        ' contribution of 50 give a share of 30 and a child contribution of 15.
        Dim contributionQuantity As Decimal = If(sumOfChildBomItems <> 0, (explosionQuantity * 100) / sumOfChildBomItems, 0)
        Dim contributionOfChildItem As Decimal = ((aParent.Contribution * contributionQuantity) / 100)

        'Checks if this is a grouped component. If it is skips this block of code.
        If ShouldConsiderComponents(childItem, GetItemType(childItem)) Then
          Dim bypassLowerLevels As Boolean = False

          'Checking the item type and the characteristic of the item
          Dim currentInfoField = Specification.GetSpecificationInfoFieldsOfTypeComponentListLazy(childItem.ComponentSp, childItem.ComponentSpVersion.Value).FirstOrDefault()

          ' Built for every considered child, but added to currentLevelComponents only when an
          ' info field exists.
          Dim componentlistDTO = New ComponentsList With {
            .BomExplosionItem = childItem,
            .ItemQuantity = explosionQuantity,
            .ItemContribution = contributionOfChildItem,
            .SourceComponentList = New ComponentListFullDTO()
          }

          'Checks if the child items have the same ComponentDeclared value as the parent declares these items in the ComponentsList
          If currentInfoField IsNot Nothing Then
            For Each item In currentInfoField.ComponentList.Components
              ' Copies the Declared flag from the components that LoadComponents put on childItem,
              ' matched by Identifier, so those components must already be loaded.
              item.Declared = childItem.Components.FirstOrDefault(Function(x) x.Identifier = item.Identifier).Declared
            Next
          End If

          If currentInfoField IsNot Nothing Then
            ' SourceComponentList is the info field's own list object, so replacing its Components
            ' also filters currentInfoField.ComponentList. The count below and the fallback list
            ' further down therefore see declared components only.
            componentlistDTO.SourceComponentList = currentInfoField.ComponentList
            'Selecting only the declared items in the ComponentsList
            componentlistDTO.SourceComponentList.Components = currentInfoField.ComponentList.Components.Where(Function(x) x.Declared).ToList()
          End If

          If currentInfoField IsNot Nothing Then
            currentLevelComponents.Add(componentlistDTO)

            ' With FirstLevelOnly, a child with declared components is treated as a leaf: its own
            ' list is used and its sub-items are not rolled up.
            If mConfiguration.ComponentLevel = ComponentLevel.FirstLevelOnly AndAlso currentInfoField.ComponentList.Components.Count > 0 Then
              bypassLowerLevels = True
            End If
          End If

          ' A child with sub-items is recursed into unless bypassed. If it also has an info field,
          ' it appears in currentLevelComponents as well.
          If Not bypassLowerLevels AndAlso childItem.Items.Count > 0 Then
            ComputeIntermediatesForChildItems(aParent, aUnit, aInfoCard, intermediatesList, childItem, explosionQuantity, contributionOfChildItem)
          ElseIf (Not bypassLowerLevels AndAlso (childItem.Items.Count = 0 AndAlso Not currentInfoField Is Nothing)) OrElse bypassLowerLevels Then
            Dim childBomItem = New BomItemWithRolledupComponents(childItem) With {.Contribution = contributionOfChildItem}
            Dim itemList As List(Of ComponentFullDTO) = Nothing

            If CustomFunction IsNot Nothing Then
              Try
                ' The hook gets a fresh GUID, the child's quantity and its declared component
                ' list.
                Dim intermediateComp = New IntermadiateComponents(Guid.NewGuid().ToString(), explosionQuantity, currentInfoField.ComponentList, childItem)

                Using scope As New CustomCodeStopwatchScope(Session, CustomFunction)
                  ' itemList and childBomItem are passed ByRef. The hook's component list comes
                  ' back in itemList, and a changed quantity updates childBomItem.Contribution and
                  ' the entry in currentLevelComponents.
                  InvokeOnRawMaterialRollup(aParent, aUnit, aInfoCard, sumOfChildBomItems, currentLevelComponents, childItem, explosionQuantity, contributionOfChildItem, componentlistDTO.GUID, childBomItem, itemList, intermediateComp)
                End Using
              Catch ex As Exception
                Log.Error(String.Format("Custom function invocation '{0}' of type '{1}' failed!", CF_NAME, GetType(IComponentDeclarationGroupOperations).Name), ex)
              End Try
            End If

            ' Without a hook, or when it failed before returning, the info field's declared list
            ' is used.
            If itemList Is Nothing Then
              itemList = currentInfoField.ComponentList.Components
            End If

            ' The flat list is turned into a tree and resequenced before the child is recorded.
            childBomItem.Intermediate = mComponentListTree.FromComponentFlatList(itemList)
            mComponentListTree.Resequence(childBomItem.Intermediate)
            childBomItem.BomItem = childItem

            aParent.ChildItems.Add(childBomItem)
          End If
        Else
          'If grouping is on level 1 then load all Components of the component group
          ComputeIntermediatesForChildItems(aParent, aUnit, aInfoCard, intermediatesList, childItem, explosionQuantity, contributionOfChildItem)
        End If
      Next

      ' Positions are found by reference (Is) on the explosion item, so they are taken before the
      ' deep copies below, which no longer refer to the same objects. FindIndex gives -1 when no
      ' child matches.
      Dim childIndexes As New Dictionary(Of String, Integer)
      For Each list In intermediatesList
        childIndexes(list.GUID) = aParent.ChildItems.FindIndex(Function(child) child.BomItem Is list.BomExplosionItem)
      Next
      For Each list In currentLevelComponents
        childIndexes(list.GUID) = aParent.ChildItems.FindIndex(Function(child) child.BomItem Is list.BomExplosionItem)
      Next

      ' From here on the lists are independent copies. The cleanup below changes only what is
      ' merged into this level's tree, not the trees kept in aParent.ChildItems.
      intermediatesList = intermediatesList.DeepClone()
      currentLevelComponents = currentLevelComponents.DeepClone()

      For Each list In intermediatesList
        ' Zero-quantity branches are pruned only from lists marked UsedAsGroup.
        If list.UsedAsGroup Then
          CleanupAfterGrouping(list.IntermediateTree)
        End If
      Next

      For Each list In currentLevelComponents
        If list.UsedAsGroup Then
          ' The flat list is turned into a tree for cleanup and flattened back afterwards.
          Dim intermediate As ComponentList.ComponentTreeNode = mComponentListTree.FromComponentFlatList(list.SourceComponentList.Components)

          CleanupAfterGrouping(intermediate)

          list.SourceComponentList.Components = mComponentListTree.ToComponentFlatList(intermediate, False)
        End If
      Next

      'Invoking OnIntermediateRollup hook
      If CustomFunction IsNot Nothing Then
        ' If the hook, or applying its results, throws, the error is logged and the lists keep any
        ' updates already applied.
        Try
          ' The hook sees this level's intermediate trees as flat lists, each with its GUID and
          ' quantity, along with the current-level lists.
          Dim intermediateRollupResult = New ComponentListIntermediateRollup()

          For Each result In intermediatesList
            Dim comps = mComponentListTree.ToComponentFlatList(result.IntermediateTree, False)
            Dim flatComponentListDto As New ComponentListFullDTO() With {
              .Components = comps,
              .Format = mConfiguration.Format
            }

            intermediateRollupResult.Intermadiates.Add((New IntermadiateComponents(result.GUID, result.ItemQuantity, flatComponentListDto, result.BomExplosionItem)))
          Next

          For Each result In currentLevelComponents
            intermediateRollupResult.CurrentLevelComponents.Add(New IntermadiateComponents(result.GUID, result.ItemQuantity, result.SourceComponentList, result.BomExplosionItem))
          Next

          ' Stored before the call because the update methods run inside it and look up children
          ' by GUID in this map.
          mRollupChildIndexes = childIndexes
          Using scope As New CustomCodeStopwatchScope(Session, CustomFunction)
            InvokeOnIntermediateRollup(aParent, aUnit, aInfoCard, sumOfChildBomItems, intermediatesList, currentLevelComponents, intermediateRollupResult)
          End Using
        Catch ex As Exception
          Log.Error(String.Format("Custom function invocation '{0}' of type '{1}' failed!", CF_NAME, GetType(IComponentDeclarationGroupOperations).Name), ex)
        End Try
      End If

      ' Intermediate trees are merged into a new root first, then the current-level lists with
      ' their contributions, and the result is resequenced.
      Dim linkedTree = MergeIntermediateRollups(intermediatesList)

      MergeCurrentLevelComponents(currentLevelComponents, linkedTree)
      mComponentListTree.Resequence(linkedTree)

      aParent.Intermediate = linkedTree

      Return linkedTree
    End Function

    ''' <summary>
    ''' Sends one level's rollup to the custom function with the parent's own contribution quantity
    ''' and the sibling total. It then applies the returned intermediate lists and current-level
    ''' lists to the copied lists and to aParent.ChildItems.
    ''' </summary>
    Private Sub InvokeOnIntermediateRollup(ByRef aParent As BomItemWithRolledupComponents, ByVal aUnit As String, aInfoCard As InfoCardFullDTO,
                                           ByVal aSumOfChildBomItems As Decimal, ByVal aIntermediatesList As List(Of IntermediateList),
                                           aCurrentLevelComponents As List(Of ComponentsList), aIntermediateRollups As ComponentListIntermediateRollup)
      Dim resultObj = Session.CustomizationObjectFactory.API.SpecificationComponent.OnIntermediateRollup(aIntermediateRollups,
                                                                                                         GetContributionQuantity(aParent.BomItem, aUnit),
                                                                                                         aSumOfChildBomItems, aParent.BomItem,
                                                                                                         aUnit, aInfoCard, CustomFunction)

      UpdateIntermediateCompList(aParent, aSumOfChildBomItems, aIntermediatesList, resultObj)

      UpdateCurrentLevelCompList(aParent, aSumOfChildBomItems, aCurrentLevelComponents, resultObj)
    End Sub

    <Log>
    Private Sub UpdateCurrentLevelCompList(ByRef aParent As BomItemWithRolledupComponents, aSumOfChildBomItems As Decimal, aCurrentLevelComponents As List(Of ComponentsList),
                                           aIntermediateRollupResult As ComponentListIntermediateRollup)
      For Each resultItem As IntermadiateComponents In aIntermediateRollupResult.CurrentLevelComponents
        ' Each result is matched to its list by GUID with First, so the hook must return only
        ' GUIDs it received.
        Dim originalComp = aCurrentLevelComponents.Where(Function(x) x.GUID = resultItem.GUID).First()

        ' The returned component list replaces the original in every case; the child entry is
        ' rebuilt only when the hook changed the quantity.
        originalComp.SourceComponentList = resultItem.ComponentList

        If originalComp.ItemQuantity <> resultItem.Quantity Then
          'aParent children merge and contribution recalculation
          UpdateOriginalCurrentRollupChangedByCF(aParent, aSumOfChildBomItems, resultItem, originalComp)
        End If
      Next
    End Sub

    Private Sub UpdateIntermediateCompList(ByRef aParent As BomItemWithRolledupComponents, ByVal aSumOfChildBomItems As Decimal, ByVal aIntermediatesList As List(Of IntermediateList),
                                           aIntermediateRollupResult As ComponentListIntermediateRollup)
      For Each resultItem In aIntermediateRollupResult.Intermadiates
        Dim originalIntermediate As IntermediateList = aIntermediatesList.Where(Function(x) x.GUID = resultItem.GUID).First()
        Dim intermediate As ComponentList.ComponentTreeNode = mComponentListTree.FromComponentFlatList(resultItem.ComponentList.Components)

        ' The returned flat list replaces the intermediate tree, and the child is updated only if
        ' the quantity changed.
        originalIntermediate.IntermediateTree = intermediate

        If originalIntermediate.ItemQuantity <> resultItem.Quantity Then
          'aParent children merge and contribution recalculation
          UpdateOriginalIntermediateRollupChangedByCF(aParent, aSumOfChildBomItems, resultItem, originalIntermediate)
        End If
      Next
    End Sub

    Private Sub UpdateOriginalIntermediateRollupChangedByCF(ByRef aParent As BomItemWithRolledupComponents, ByVal aSumOfChildBomItems As Decimal,
                                                            ByVal aChangedIntermediate As IntermadiateComponents, ByRef aOriginalIntermediateList As IntermediateList)
      ' The contribution is recomputed from the new quantity against the sibling total measured
      ' before the hook. For example, a parent contribution of 50, a total of 100 and a new
      ' quantity of 40 give 20.
      Dim contributionFirstPart As Decimal = RecalculateContributionForChildItem(aParent.Contribution, aChangedIntermediate.Quantity.Value, aSumOfChildBomItems)

      aOriginalIntermediateList.ItemContribution = contributionFirstPart
      aOriginalIntermediateList.ItemQuantity = aChangedIntermediate.Quantity

      ' The child is updated in place from a copy of the hook's result, so later changes to that
      ' result do not reach it.
      Dim intermediateRollupResult As IntermadiateComponents = aChangedIntermediate.DeepClone()
      ' The child is found by the position recorded for this list's GUID before the lists were
      ' copied.
      Dim index As Integer = mRollupChildIndexes(aOriginalIntermediateList.GUID)
      Dim intermediate As ComponentList.ComponentTreeNode = mComponentListTree.FromComponentFlatList(intermediateRollupResult.ComponentList.Components)

      aParent.ChildItems(index).BomItem = intermediateRollupResult.BomExplosionItem
      aParent.ChildItems(index).Intermediate = intermediate
      aParent.ChildItems(index).Contribution = contributionFirstPart
    End Sub

    <Log>
    Private Sub UpdateOriginalCurrentRollupChangedByCF(ByRef aParent As BomItemWithRolledupComponents, ByVal aSumOfChildBomItems As Decimal,
                                                       ByVal aChangedCurrentLevelComp As IntermadiateComponents, ByRef aOriginalCurrentCompList As ComponentsList)
      Dim contributionNew As Decimal = RecalculateContributionForChildItem(aParent.Contribution, aChangedCurrentLevelComp.Quantity.Value, aSumOfChildBomItems)
      aOriginalCurrentCompList.ItemContribution = contributionNew

      Dim currentLevelChangedResultComps As IntermadiateComponents = aChangedCurrentLevelComp.DeepClone()

      aOriginalCurrentCompList.ItemQuantity = currentLevelChangedResultComps.Quantity

      ' Unlike the intermediate case, the child entry is replaced by a new object built from a
      ' copy of the hook's result.
      Dim updatedChild As BomItemWithRolledupComponents = New BomItemWithRolledupComponents(currentLevelChangedResultComps.BomExplosionItem) With {.Contribution = contributionNew}

      Dim intermediate As ComponentList.ComponentTreeNode = mComponentListTree.FromComponentFlatList(currentLevelChangedResultComps.ComponentList.Components)
      updatedChild.Intermediate = intermediate

      Dim index As Integer = mRollupChildIndexes(aOriginalCurrentCompList.GUID)

      'Replacing the original currentCurrentLevelcomps with new cf currentlevelcomps
      aParent.ChildItems(index) = updatedChild
    End Sub

    Private Sub InvokeOnRawMaterialRollup(ByVal aParent As BomItemWithRolledupComponents, ByVal aUnit As String, aInfoCard As InfoCardFullDTO,
                                          ByVal aSumOfChildBomItems As Decimal, ByRef aCurrentLevelComponents As List(Of ComponentsList),
                                          ByRef aChildItem As BillOfMaterialExplosionItemDTO, ByVal aChildItemQuantity As Decimal, ByVal aContribution As Decimal,
                                          ByVal aComponentsListGUID As String, ByRef aChild As BomItemWithRolledupComponents, ByRef aComponentListDTOs As List(Of ComponentFullDTO),
                                          ByVal aObj As IntermadiateComponents)
      ' The returned list reaches the caller through the ByRef parameter. A quantity change is
      ' read from aObj, the object sent to the hook, not from the returned one.
      Dim resultObj = Session.CustomizationObjectFactory.API.SpecificationComponent.OnRawMaterialRollup(aObj, aContribution, aUnit, aInfoCard, CustomFunction)

      aComponentListDTOs = resultObj.ComponentList.Components

      If aObj.Quantity <> aChildItemQuantity Then
        UpdateOriginalRollupIfChangedByCustomHook(aParent, aSumOfChildBomItems, aCurrentLevelComponents, aChildItem,
                                                  aComponentsListGUID, aChild, aObj, resultObj)
      End If
    End Sub

    <Log>
    Private Sub MergeCurrentLevelComponents(aCurrentLevelComponents As List(Of ComponentsList), aIntermediateRollup As ComponentList.ComponentTreeNode)
      'Merging and appending to base tree
      For Each itemCurrentLevelComp In aCurrentLevelComponents
        Dim currentLevelComp As ComponentsList = itemCurrentLevelComp
        Dim isGroup As Boolean = currentLevelComp.UsedAsGroup

        ' Components of lists used as groups get empty allergen lists and are merged with the last
        ' argument set to False.
        If isGroup Then
          For Each alergensId In currentLevelComp.SourceComponentList.Components
            alergensId.Allergens = New List(Of AllergenDTO)()
          Next

        End If

        MergeComponentList(currentLevelComp.SourceComponentList, currentLevelComp.ItemContribution, aIntermediateRollup, Not isGroup)
      Next
    End Sub

    Private Function MergeIntermediateRollups(aIntermediatesList As List(Of IntermediateList)) As ComponentList.ComponentTreeNode
      ' Starts from an empty root node that collects every intermediate tree.
      Dim linkedTree As New ComponentList.ComponentTreeNode()

      'Merging and appending to base tree
      For Each item As IntermediateList In aIntermediatesList
        Dim isGroup As Boolean = item.UsedAsGroup

        If isGroup Then
          ' Group trees lose their allergens before merging, as in MergeCurrentLevelComponents.
          item.IntermediateTree.ClearAllergens()
        End If

        'Merging and appending to base tree
        mComponentListTree.MergeLevel(linkedTree, item.IntermediateTree, Not isGroup)
      Next

      Return linkedTree
    End Function

    ''' <summary>
    ''' Applies a quantity changed by the raw-material hook. The child's contribution is recomputed
    ''' against the sibling total from before the hook, the explosion item takes the new quantity,
    ''' and the current-level entry is replaced.
    ''' </summary>
    <Log>
    Private Sub UpdateOriginalRollupIfChangedByCustomHook(ByVal aParent As BomItemWithRolledupComponents, ByVal aSumOfChildBomItems As Decimal, ByRef aCurrentLevelComponents As List(Of ComponentsList),
                                                          ByRef aChildItem As BillOfMaterialExplosionItemDTO, ByVal aComponentsListGUID As String, ByRef aChild As BomItemWithRolledupComponents,
                                                          ByVal aObj As IntermadiateComponents, ByVal aResult As IntermadiateComponents)
      'Assigning a new contribution
      aChild.Contribution = RecalculateContributionForChildItem(aParent.Contribution, aObj.Quantity.Value, aSumOfChildBomItems)

      'Assigning the quantity to the childItem (which will be used in latter steps)
      aChildItem.Quantity = aObj.Quantity

      ' The entry for this child was added to currentLevelComponents before the hook ran, since
      ' this path needs an info field. It is found by GUID and replaced with one carrying the
      ' hook's list and quantity.
      Dim index = aCurrentLevelComponents.FindIndex(Function(x) x.GUID = aComponentsListGUID)
      Dim newList = New ComponentsList With {.BomExplosionItem = aChildItem, .ItemQuantity = aObj.Quantity, .ItemContribution = aChild.Contribution, .SourceComponentList = aResult.ComponentList}

      aCurrentLevelComponents(index) = newList
    End Sub

    ''' <summary>
    ''' The child's tree is computed before the child is recorded, so its own ChildItems are
    ''' complete when it is added to aParent.
    ''' </summary>
    Private Sub ComputeIntermediatesForChildItems(ByVal aParent As BomItemWithRolledupComponents, ByVal aUnit As String, aInfoCard As InfoCardFullDTO, ByVal aIntermediatesList As List(Of IntermediateList),
                                                  ByVal aChildItem As BillOfMaterialExplosionItemDTO, ByVal aChildItemQuantity As Decimal, ByVal aContribution As Decimal)
      'Invoke recursively to take the entire BOM tree
      Dim childBomItem = New BomItemWithRolledupComponents(aChildItem) With {.Contribution = aContribution}

      Dim intermediate As ComponentList.ComponentTreeNode = ComputeIntermediateComponents(childBomItem, aUnit, aInfoCard)

      ' The intermediate is the same tree object as childBomItem.Intermediate, because
      ' ComputeIntermediateComponents stores its result on the item it was given. The two stay
      ' shared until the caller deep-copies intermediatesList.
      aIntermediatesList.Add(New IntermediateList With {.BomExplosionItem = aChildItem,
                                                 .ItemQuantity = aChildItemQuantity, .ItemContribution = aContribution, .IntermediateTree = intermediate})
      aParent.ChildItems.Add(childBomItem)
    End Sub

    ''' <summary>
    ''' Same formula as contributionOfChildItem: quantity over the sibling total in percent, scaled
    ''' by the parent's contribution. For example, parent 50, quantity 25 and total 100 give 12.5.
    ''' </summary>
    <Log>
    Private Function RecalculateContributionForChildItem(ByVal aParentContribution As Decimal, aQuantity As Decimal, ByVal aSumOfChildBomItems As Decimal) As Decimal
      Dim childItemContribution As Decimal = (aQuantity * 100) / aSumOfChildBomItems

      Return ((aParentContribution * childItemContribution) / 100)
    End Function

    <Log>
    Private Function GetItemType(aBomExplosionItem As BillOfMaterialExplosionItemDTO) As ExplosionItemType
      ' Runs a database query on each call. An item is a BOM when a BOM header exists for its
      ' specification and version, and a raw material otherwise.
      Return If(Session.Context.RndvBomHeader.Any(Function(x) x.SP = aBomExplosionItem.ComponentSp AndAlso x.SP_VERSION = aBomExplosionItem.ComponentSpVersion.Value), ExplosionItemType.Bom, ExplosionItemType.RawMaterial)
    End Function

    ''' <summary>
    ''' Collects, in pre-order, the identifiers of all nodes at quantity 0. Nodes without data are
    ''' skipped, but their children are still visited.
    ''' </summary>
    <Log>
    Private Sub ComputeZeroValueComponents(aNode As ComponentList.ComponentTreeNode, aResultList As List(Of Decimal))
      'Checks if the Component has the value zero
      If aNode.Data IsNot Nothing Then
        If aNode.Data.Quantity = 0 Then
          aResultList.Add(aNode.Data.Identifier)
        End If
      End If

      For Each child In aNode.Childs
        'Checks recursively if the Component's child is the value zero
        ComputeZeroValueComponents(child, aResultList)
      Next
    End Sub
  End Class
End Namespace
