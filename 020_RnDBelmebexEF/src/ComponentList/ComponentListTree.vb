Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Belmebex.EF.Component
Imports RnD.Model.EF
Imports AutoMapper
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Common

Namespace ComponentList
Public Class ComponentListTree
    Inherits RnD.BusinessLayer.EF.Base.BusinessObject

    Private Shared Sub AddChildNodes(aParentNode As ComponentTreeNode,
                                     aComponentFlatList As List(Of ComponentFullDTO))

        ' Children are linked through ParentIdentifier to the parent's Identifier, not to its
        ' component ID.
        Dim lChildNodes = (From child As ComponentFullDTO In aComponentFlatList
                           Where child.ParentIdentifier.HasValue AndAlso child.ParentIdentifier.Value = aParentNode.Data.Identifier
                           Select New ComponentTreeNode(child)).ToList()

        aParentNode.Childs = lChildNodes

        'first add all child nodes before calling the child nodes itself!!! 
        'This way, the parent - child relation is already known to the child nodes.
        lChildNodes.ForEach(Sub(childNode) AddChildNodes(childNode, aComponentFlatList))

    End Sub

    ''' <summary>
    ''' Created on first use with this object's session.
    ''' </summary>
    Private ReadOnly Property Component As RnD.Belmebex.EF.Component.Component
        Get
            If mComponent Is Nothing Then
                mComponent = New RnD.Belmebex.EF.Component.Component(Session)
            End If
            Return mComponent
        End Get
    End Property
    Private mComponent As RnD.Belmebex.EF.Component.Component

    Private ReadOnly Property InfoFieldComponentList As InfoFieldComponentList
        Get
            If mInfoFieldComponentList Is Nothing Then
                mInfoFieldComponentList = New InfoFieldComponentList(Session)
            End If
            Return mInfoFieldComponentList
        End Get
    End Property
    Private mInfoFieldComponentList As InfoFieldComponentList

#Region "Constructors"

    ''' <summary>
    ''' By default, identical components merge regardless of their children, and lower levels use
    ''' relative quantities.
    ''' </summary>
    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), Optional aMergeIdenticalComponentsWithDifferentChilds As Boolean = True, Optional aUseAbsoluteQtyForLowerLevels As Boolean = False)
        MyBase.New(aSession)
        mMergeIdenticalComponentsWithDifferentChilds = aMergeIdenticalComponentsWithDifferentChilds
        mUseAbsoluteQtyForLowerLevels = aUseAbsoluteQtyForLowerLevels
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Convert the generic component database list to a class based tree
    ''' </summary>
    ''' <param name="aComponentFlatList">The flat component list</param>
    ''' <remarks>The default Behaviour is to add child components.</remarks>
    Public Function FromComponentFlatList(ByVal aComponentFlatList As List(Of ComponentFullDTO)) As ComponentTreeNode

        Dim lComponentTree As New ComponentTreeNode
        If aComponentFlatList IsNot Nothing Then
            ' Only entries without a ParentIdentifier start a branch. An entry whose parent is not
            ' in the list is never reached and is left out of the tree.
            Dim lRootComponents = (From x As ComponentFullDTO In aComponentFlatList
                                   Where Not x.ParentIdentifier.HasValue).ToList
            For Each lComponent As ComponentFullDTO In lRootComponents
                Dim lNewNode As New ComponentTreeNode(lComponent)
                Call AddChildNodes(lNewNode, aComponentFlatList)
                lComponentTree.Childs.Add(lNewNode)
            Next
        End If
        Return lComponentTree

    End Function


    Public Function ToComponentFlatList(ByVal aComponentListTreeNode As ComponentTreeNode,
                                        Optional ByVal aOrderByQuantity As Boolean = False) As List(Of ComponentFullDTO)
        Dim lSortedList As New List(Of ComponentFullDTO)
        If aComponentListTreeNode IsNot Nothing Then
            Dim lChilds = aComponentListTreeNode.Childs
            'When at the root node, sort the childs.
            If aOrderByQuantity Then lChilds = (From node As ComponentTreeNode In lChilds Order By node.Data.Quantity.GetValueOrDefault Descending).ToList
            For Each lChildNode In lChilds
                lSortedList.Add(lChildNode.Data)
                Call GetChildComponents(lChildNode, lSortedList, aOrderByQuantity)
            Next
        End If

        For Each lComponent In lSortedList
            ' Numbering follows depth-first order, so every parent comes before its children.
            lComponent.OrderNumber = lSortedList.IndexOf(lComponent)
        Next

        Return lSortedList

    End Function

    Public Sub Resequence(ByVal aComponentTree As ComponentTreeNode)

        ' The tree is flattened in tree order first, so every node and its parent end up in the
        ' same renumbered list.
        Call Resequence(ToComponentFlatList(aComponentTree, False))

    End Sub

    Public Sub Resequence(ByVal aComponentFlatList As List(Of ComponentFullDTO))

        Dim lNewParentIdentifier As New Dictionary(Of Decimal, Decimal)

        'collect new sequences
        Dim lComponentIds As List(Of Decimal) = aComponentFlatList.Select(Function(x) x.Identifier).Distinct.ToList
        ' One new sequence is drawn per distinct Identifier. Every ParentIdentifier must also be
        ' an Identifier in the list, or the dictionary lookup below throws.
        Dim lNewSeqs As List(Of Decimal) = MyBase.SequenceGenerator.GetSequenceList(Of RndvSpIiComp)(lComponentIds.Count)

        For i As Integer = 0 To lComponentIds.Count - 1
            lNewParentIdentifier.Add(lComponentIds(i), lNewSeqs(i))
        Next

        For Each lComponent As ComponentFullDTO In aComponentFlatList
            lComponent.Identifier = lNewParentIdentifier(lComponent.Identifier)
            lComponent.ParentIdentifier = If(lComponent.ParentIdentifier.HasValue, New Decimal?(lNewParentIdentifier(lComponent.ParentIdentifier.Value)), Nothing)

            ' Attributes follow their component to its new identifier.
            If lComponent.Attributes IsNot Nothing Then lComponent.Attributes.ToList.ForEach(Function(a) As Boolean
                                                                                                 a.ParentId = lComponent.Identifier
                                                                                                 Return True
                                                                                             End Function)
        Next

    End Sub

    Public Sub Format(ByVal aComponentFlatList As List(Of ComponentFullDTO), ByVal aFormat As String)
        aComponentFlatList.ForEach(Sub(lComponent) lComponent.StringQuantity = ValueFormatter.FormatResult(lComponent.Quantity, Nothing, aFormat).StringValue)
    End Sub

    Public Sub CalculateAbsoluteQuantities(ByVal aComponentNode As ComponentTreeNode,
                                           ByVal aParentQuantity As Decimal?)

        ' If the parent quantity or the node is missing, nothing below it is changed.
        If aParentQuantity.HasValue AndAlso aComponentNode IsNot Nothing Then
            For Each x In aComponentNode.Childs
                Dim lAbsoluteQty? As Decimal = Nothing
                If x.Data.Quantity.HasValue Then
                    ' Example: a parent quantity of 200 and a child at 25 percent give 50. A child
                    ' without a quantity stays Nothing, and so do all nodes below it.
                    lAbsoluteQty = aParentQuantity * x.Data.Quantity.GetValueOrDefault / 100
                End If

                If aComponentNode.IsRoot Then
                    'first level components will reflect the relative quantity as in the tree!!!
                    x.Data.Quantity = lAbsoluteQty
                    ' At the first level the absolute share is stored in Quantity, and
                    ' AbsoluteQuantity is set to 0 as a marker. MergeLevel and SubstractLevel test
                    ' for that 0 to tell first-level nodes apart.
                    x.Data.AbsoluteQuantity = If(lAbsoluteQty.HasValue, New Decimal?(0), Nothing)
                Else
                    x.Data.AbsoluteQuantity = lAbsoluteQty
                End If
                'recursive call to calculate the absolute quantity of its children
                CalculateAbsoluteQuantities(x, lAbsoluteQty)
            Next
        End If

    End Sub


    Public Sub MergeLevel(aParentNode As ComponentTreeNode, ByVal aNodeToMergeWithParent As ComponentTreeNode, Optional ByVal aMergeAllergens As Boolean = True)

        For Each x In aNodeToMergeWithParent.Childs
            ' The third argument is aIgnoreChildDifferences. When the merge flag is True,
            ' components match on ID alone and their children are merged regardless of structure.
            Dim y = FindSameComponent(x, aParentNode.Childs, mMergeIdenticalComponentsWithDifferentChilds)

            If y Is Nothing Then
                ' An unmatched node moves under the new parent. The root has no Data, so nodes
                ' placed there get no ParentIdentifier.
                x.Data.ParentIdentifier = If(aParentNode.Data IsNot Nothing, New Decimal?(aParentNode.Data.Identifier), Nothing)
                aParentNode.Childs.Add(x)
            Else
                'make sure the nodes which will become 'common' based on this merge, having the same real parent quantity.
                'otherwise the quantities of lower levels will be wrong or define a wrong measure unit.
                If aParentNode.IsRoot Then
                    ' The sum is only written when at least one side has a value. Two missing
                    ' quantities stay Nothing, and 30 + Nothing gives 30.
                    If y.Data.Quantity.HasValue OrElse x.Data.Quantity.HasValue Then
                        y.Data.Quantity = y.Data.Quantity.GetValueOrDefault + x.Data.Quantity.GetValueOrDefault
                    End If
                    ' Both child sets are rescaled to the merged quantity before the recursive
                    ' merge below, so their quantities share one basis when they are combined.
                    RecalculateRelativeQuantities(x.Childs, y.Data.Quantity)
                    RecalculateRelativeQuantities(y.Childs, y.Data.Quantity)
                Else
                    ' A first-level parent carries AbsoluteQuantity 0 (see
                    ' CalculateAbsoluteQuantities), so its absolute share is read from Quantity
                    ' instead. A missing absolute quantity also falls back to Quantity.
                    Dim lParentNewAbsoluteQuantity As Decimal? = If(aParentNode.Data.AbsoluteQuantity <> 0, aParentNode.Data.AbsoluteQuantity, aParentNode.Data.Quantity)
                    If y.Data.AbsoluteQuantity.HasValue OrElse x.Data.AbsoluteQuantity.HasValue Then
                        y.Data.AbsoluteQuantity = y.Data.AbsoluteQuantity.GetValueOrDefault + x.Data.AbsoluteQuantity.GetValueOrDefault
                    End If

                    ' The relative share is recomputed from the summed absolute quantity. Example:
                    ' 6 + 4 = 10 absolute under a parent of 40 gives 25.
                    RecalculateRelativeQuantity(y, lParentNewAbsoluteQuantity)
                    RecalculateRelativeQuantities(x.Childs, y.Data.AbsoluteQuantity)
                    RecalculateRelativeQuantities(y.Childs, y.Data.AbsoluteQuantity)
                End If
                'make sure to add all allergens of the changed units to the parent within the tree!
                If aMergeAllergens Then MergeAllergens(y, x)
                ' Recurse so that x's children are merged into the matching node y.
                MergeLevel(y, x, aMergeAllergens)
            End If
        Next

    End Sub

    Public Sub SubstractLevel(aComponentNode As ComponentTreeNode, aToSubstractNode As ComponentTreeNode, ByVal aContribution As Decimal, Optional aDefaultFormat As String = Nothing)

        For Each x In aToSubstractNode.Childs
            Dim y = FindSameComponent(x, aComponentNode.Childs, mMergeIdenticalComponentsWithDifferentChilds)
            If y IsNot Nothing Then
                Dim lFormat = If(String.IsNullOrEmpty(y.Data.Format), aDefaultFormat, y.Data.Format) 'Get format for values substracted from the node you start from.
                ' AbsoluteQuantity 0 marks a first-level node whose Quantity is already absolute.
                ' At a contribution of 100 no scaling is needed, so the flag is cleared.
                Dim lAreAbsoluteQuantitiesZero = y.Data.AbsoluteQuantity = 0
                lAreAbsoluteQuantitiesZero = If(aContribution = 100, False, lAreAbsoluteQuantitiesZero)
                If lAreAbsoluteQuantitiesZero Then
                    ' Example: a quantity of 40 at a contribution of 25 gives 10 to subtract.
                    Dim lNewAbsoluteQty As Decimal? = x.Data.Quantity * aContribution / 100
                    x.Data.Quantity = lNewAbsoluteQty
                End If

                y.Data.Quantity -= x.Data.Quantity
                y.Data.StringQuantity = ValueFormatter.FormatResult(y.Data.Quantity, Nothing, lFormat).StringValue
                ' Rounding to 6 decimals lets a tiny residue count as zero. The node is only
                ' removed when every quantity below it is also zero or missing.
                If Decimal.Round(y.Data.Quantity.GetValueOrDefault, 6) = 0 AndAlso TreeHasValueZero(y) Then
                    'nothing more to subtract from, delete node
                    aComponentNode.Childs.Remove(y)
                Else 'if we would add everything below then everything would be deleted
                    Call SubstractLevel(y, x, aContribution, aDefaultFormat)
                    ' Subtracting the lower levels can leave the node empty, so the check is
                    ' repeated after the recursive call.
                    If Decimal.Round(y.Data.Quantity.GetValueOrDefault, 6) = 0 AndAlso TreeHasValueZero(y) Then aComponentNode.Childs.Remove(y)
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns True for a leaf. Children without Data or without a Quantity are ignored, and one
    ''' non-zero quantity anywhere in the subtree gives False.
    ''' </summary>
    Private Function TreeHasValueZero(aComponentTreeNode As ComponentTreeNode) As Boolean

        For Each child In aComponentTreeNode.Childs
            If child.Data IsNot Nothing AndAlso child.Data.Quantity IsNot Nothing Then
                If child.Data.Quantity = 0 Then
                    Dim lFound = TreeHasValueZero(child)
                    If Not lFound Then Return False
                Else
                    Return False
                End If
            End If
        Next

        Return True

    End Function
    ''' <summary>
    ''' This function recalucalues the relative quantities based upon the parent quantity
    ''' </summary>
    ''' <param name="aComponentNodes">The parent components of the childs that need to be recalulated</param>
    ''' <param name="aNewParentQuantity">The new parent quantity</param>
    ''' <remarks>aNewParentQauantity may not be bigger than 100, so Sum of 100 can be avoided!</remarks>
    ''' <amendments>
    ''' Define Measure units when components are mixed with different root measure units.
    ''' In normal cases when a recipe is declared or a component should be merged, 
    ''' the quantity is absolute, except for the root level where the relative 
    ''' percentage values are taken into account for merging and declaring.
    ''' </amendments>
    Public Sub RecalculateRelativeQuantities(aComponentNodes As List(Of ComponentTreeNode), ByVal aNewParentQuantity As Decimal?)
        'Scenario: Recalculate relative quantities for the childs of the selected parent.
        For Each lChildNode In aComponentNodes

            'When the merge is done, the components will no longer be in sync with the real component. (Seperate application !)
            'When not startLevel, then do not use the relative quantity but use the unique quantity (= ABS% of the real unit
            'NOTE that ONLY the root level may Relative quantities!!!!
            If mUseAbsoluteQtyForLowerLevels Then
                ' In absolute mode the parent quantity is ignored, and the child's
                ' AbsoluteQuantity is taken as is.
                lChildNode.Data.Quantity = lChildNode.Data.AbsoluteQuantity
            Else
                ' A missing or zero parent quantity leaves the child unchanged, which avoids a
                ' division by zero.
                If aNewParentQuantity.HasValue AndAlso aNewParentQuantity <> 0 Then
                    If lChildNode.Data.AbsoluteQuantity.HasValue Then
                        Dim lNewQty As Decimal = (lChildNode.Data.AbsoluteQuantity.Value * 100)
                        ' Example: an absolute quantity of 5 under a parent of 20 gives 25
                        ' percent.
                        lChildNode.Data.Quantity = lNewQty / aNewParentQuantity
                    Else
                        lChildNode.Data.Quantity = Nothing
                    End If
                End If
            End If

        Next
    End Sub

    Public Sub RecalculateRelativeQuantity(aComponentNode As ComponentTreeNode, ByVal aNewParentQuantity As Decimal?)

        If mUseAbsoluteQtyForLowerLevels Then
            aComponentNode.Data.Quantity = aComponentNode.Data.AbsoluteQuantity
        Else
            'When the merge is done, the components will no longer be in sync with the real component. (Seperate application !)
            'When not startLevel, then do not use the relative quantity but use the unique quantity (= ABS% of the real unit
            'NOTE that ONLY the root level may Relative quantities!!!!

            If aNewParentQuantity.HasValue AndAlso aNewParentQuantity <> 0 Then
                If aComponentNode.Data.AbsoluteQuantity.HasValue Then
                    Dim lNewQty As Decimal = (aComponentNode.Data.AbsoluteQuantity.Value * 100)
                    aComponentNode.Data.Quantity = lNewQty / aNewParentQuantity
                Else
                    aComponentNode.Data.Quantity = Nothing
                End If
            End If
        End If
    End Sub

    Public Sub RecalculateTo100(aParentNode As ComponentTreeNode)

        Dim lDeclaredQuantity As Decimal = 0
        For Each x In aParentNode.Childs
            If x.Data.Declared Then
                lDeclaredQuantity += x.Data.Quantity.GetValueOrDefault
                ' Declared children are first scaled against their own declared sums, before this
                ' level is rescaled.
                RecalculateTo100(x)
            End If
        Next


        ' AndAlso binds tighter than OrElse here. In relative mode, a declared sum of 0 or 100
        ' needs no scaling. In absolute mode, only a sum of 0 stops, because non-root children are
        ' scaled to the parent quantity, not to 100.
        If Not mUseAbsoluteQtyForLowerLevels AndAlso (lDeclaredQuantity = 0 OrElse lDeclaredQuantity = 100) OrElse mUseAbsoluteQtyForLowerLevels AndAlso lDeclaredQuantity = 0 Then
            Exit Sub
        End If

        'Check wheter the lower levels have declared childs that need to be taken into account
        For Each x In aParentNode.Childs
            Dim lNewQuantity As Decimal? = Nothing
            'Only direct childs of the node that has to be limited return have to be recalculated.
            'the childs below automatically change compaired to their parent.
            If x.Data.Declared Then
                If mUseAbsoluteQtyForLowerLevels Then
                    If aParentNode.IsRoot Then
                        If x.Data.Quantity.HasValue Then
                            ' Example: declared children of 30 and 20 sum to 50 and become 60 and
                            ' 40.
                            lNewQuantity = (x.Data.Quantity.Value / lDeclaredQuantity) * 100
                        End If
                    Else
                        If x.Data.Quantity.HasValue AndAlso aParentNode.Data.Quantity.HasValue AndAlso aParentNode.Data.Quantity.Value <> 0 Then
                            ' Declared children are scaled to the parent quantity instead of 100.
                            ' Example: 30 and 20 under a parent of 25 become 15 and 10.
                            lNewQuantity = (x.Data.Quantity.GetValueOrDefault / lDeclaredQuantity) * aParentNode.Data.Quantity.GetValueOrDefault
                        End If
                    End If
                    'Relative recalculation back to 100 should occur for the declared childs above (direct children of the selected root node). When they are
                    'recalculated back to 100 then, the function to recalculate their children is called !!!
                    RecalculateTo100(x)
                Else
                    If x.Data.Quantity.HasValue Then
                        lNewQuantity = (x.Data.Quantity.Value / lDeclaredQuantity) * 100
                    End If
                End If

                ' Non-declared children keep their quantity. A declared child with no quantity
                ' stays Nothing.
                x.Data.Quantity = lNewQuantity

            End If
        Next

    End Sub


    Public Function FindNodeByIdentifier(aIdentifier As Decimal, aComponentTreeNode As ComponentTreeNode) As ComponentTreeNode
        ' The root node carries no Data, so it is never matched itself.
        If Not aComponentTreeNode.IsRoot AndAlso aComponentTreeNode.Data.Identifier.Equals(aIdentifier) Then
            Return aComponentTreeNode
        Else
            If aComponentTreeNode.Childs.Any Then
                For Each child In aComponentTreeNode.Childs
                    Dim lFound = FindNodeByIdentifier(aIdentifier, child)
                    If lFound IsNot Nothing Then Return lFound
                Next
            End If
        End If

        Return Nothing
    End Function

    Public Function GetParent(aRoot As ComponentTreeNode, aNode As ComponentTreeNode) As ComponentTreeNode
        Dim lParent As ComponentTreeNode

        ' A node without a ParentIdentifier sits directly under the root. If the parent cannot be
        ' found, Nothing is returned.
        If aNode.Data.ParentIdentifier.HasValue Then
            lParent = FindNodeByIdentifier(aNode.Data.ParentIdentifier.Value, aRoot)
        Else
            lParent = aRoot
        End If

        Return lParent
    End Function

    ''' <summary>
    ''' Searches a node which has the same component type as the node you want to check.
    ''' </summary>
    ''' <param name="aComponentNodeToCheck">Node to compare with the list of components</param>
    ''' <param name="aListToSearch">The list to seach for the componentnode.</param>
    ''' <param name="aIgnoreChildDifferences">Determines whether or not to check if the childs have been modified. Default true</param>
    ''' <returns>The same node as the node to check or nothing when nothing has been found.</returns>
    Public Function FindSameComponent(aComponentNodeToCheck As ComponentTreeNode, ByVal aListToSearch As List(Of ComponentTreeNode), Optional aIgnoreChildDifferences As Boolean = True) As ComponentTreeNode
        Dim lFound As ComponentTreeNode
        ' Matching uses the component ID, not the node Identifier, so the same component under
        ' different nodes counts as the same.
        Dim lSameNodeFound = aListToSearch.FirstOrDefault(Function(x) x.Data.ID.Value = aComponentNodeToCheck.Data.ID.Value)
        If lSameNodeFound Is Nothing Then
            Return Nothing
        Else
            If aIgnoreChildDifferences Then
                lFound = lSameNodeFound
            Else
                'if they are both leafnodes they are obviously identical...
                If (Not lSameNodeFound.Childs.Any AndAlso Not aComponentNodeToCheck.Childs.Any) OrElse ChildStructureIdentical(aComponentNodeToCheck, lSameNodeFound) Then
                    lFound = lSameNodeFound
                Else
                    Return Nothing
                End If
            End If
        End If

        Return lFound

    End Function


    Public Sub MergeAllergens(aNode As ComponentTreeNode, aNodeToMerge As ComponentTreeNode)
        ' Allergens keeps only inherited ones: the union of both nodes, without those the node
        ' declares directly, compared by allergen ID.
        aNode.Data.Allergens = aNode.Data.Allergens.Union(aNodeToMerge.Data.Allergens, Me.AllergenComparer).Except(aNode.Data.DirectAllergens, Me.AllergenComparer)
    End Sub

    ''' <summary>
    ''' Collects direct and inherited allergens of all given components, each allergen once by ID.
    ''' </summary>
    Public Function GetAllAllergens(aComponents As List(Of ComponentFullDTO)) As List(Of AllergenDTO)
        Dim lAllergens As New List(Of AllergenDTO)
        aComponents.ForEach(Sub(comp)
                                lAllergens = lAllergens.Union(comp.DirectAllergens, Me.AllergenComparer).ToList
                                lAllergens = lAllergens.Union(comp.Allergens, Me.AllergenComparer).ToList
                            End Sub)

        lAllergens = lAllergens.Distinct(AllergenComparer).ToList
        Return lAllergens
    End Function

    Public Function GetAllAllergens(aComponent As ComponentFullDTO) As List(Of AllergenDTO)
        Dim lAllAllergens As New List(Of AllergenDTO)
        lAllAllergens = lAllAllergens.Union(aComponent.DirectAllergens, Me.AllergenComparer).ToList
        lAllAllergens = lAllAllergens.Union(aComponent.Allergens, Me.AllergenComparer).ToList
        Return lAllAllergens.Distinct(AllergenComparer).ToList
    End Function

    Public Sub UpdateComponents(aComponents As List(Of ComponentFullDTO))
        For Each lComponentFullDTO In aComponents
            ' Only components that are still active are updated; all others are skipped.
            Dim lComponentToReCreate = Me.Component.GetActive(lComponentFullDTO.ID.Value)
            If lComponentToReCreate IsNot Nothing Then
                ComponentAssembler.MapConfigurationPropertiesOnly(lComponentToReCreate, lComponentFullDTO)
                Me.InfoFieldComponentList.AddOrUpdateDefaultSynonym(lComponentFullDTO)
            End If
        Next

    End Sub


    Public Function DeclareAllergens(aComponentNode As ComponentTreeNode, Optional aInheritChildAllergens As Boolean = False) As List(Of AllergenDTO)

        Dim lAllergens As List(Of AllergenDTO)
        lAllergens = GetAllAllergens(aComponentNode.Data)

        'add all allergens of the childcomponents so that they can be overritten and not appear automatically anymore.
        If aInheritChildAllergens Then
            For Each lChildNode In aComponentNode.Childs
                ' Passing True collects the allergens of the whole subtree, not just the direct
                ' children.
                lAllergens.AddRange(DeclareAllergens(lChildNode, True))
            Next
        End If

        'remove duplicate allergens.
        lAllergens = lAllergens.Distinct(AllergenComparer).ToList

        Return lAllergens

    End Function

    Friend Function RemoveNodeByIdentifier(aNode As ComponentTreeNode, aIdentifier As Decimal) As Boolean
        For Each lChildnode In aNode.Childs
            If lChildnode.Data.Identifier.Equals(aIdentifier) Then
                ' Removing from the list being enumerated is only possible because the method
                ' returns at once. Only the first node with this identifier is removed.
                aNode.Childs.Remove(lChildnode)
                Return True
            Else
                Dim lFound = RemoveNodeByIdentifier(lChildnode, aIdentifier)
                If lFound Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    Friend Sub ReplaceNodeWithItsChildren(aParentNode As ComponentTreeNode, aChild As ComponentTreeNode)
        Dim lChildNodes = aChild.Childs
        Dim lCurrentIndex = aParentNode.Childs.IndexOf(aChild)
        'Note that the grandchilds should be added below the grandfather
        'otherwise the lower levels are taking the incorrect parent root measure unit!
        aParentNode.Childs.Remove(aChild)
        Dim lOriginalChildQuantity = aChild.Data.Quantity
        Call aChild.Childs.ForEach(Function(lChild)
                                       If aParentNode.IsRoot = True Then
                                           lChild.Data.ParentIdentifier = Nothing
                                       Else
                                           lChild.Data.ParentIdentifier = aParentNode.Data.Identifier
                                       End If

                                       ' Grandchildren now hang directly under the grandparent, so
                                       ' their share is multiplied by the removed child's share.
                                       ' Example: 50 percent of a 40 percent child gives 20. A
                                       ' missing quantity on either side gives Nothing.
                                       lChild.Data.Quantity = (((lChild.Data.Quantity * lOriginalChildQuantity) / 100))

                                       Return True
                                   End Function)

        For Each x In aChild.Childs
            ' A child whose component ID already exists under the parent goes to MergeLevel
            ' instead of being inserted.
            If aParentNode.Childs.Any(Function(y) y.Data.ID.Equals(x.Data.ID)) Then
                MergeLevel(aParentNode, x, True)
            Else
                ' The remaining children are inserted where the removed child stood, in their
                ' original order.
                aParentNode.Childs.Insert(lCurrentIndex, x)
                lCurrentIndex += 1
            End If

        Next

    End Sub

    Private Function ChildStructureIdentical(aNodeA As ComponentTreeNode, aNodeB As ComponentTreeNode) As Boolean
        ' The inner overload always assigns a value, so the conversion to Boolean below does not
        ' see Nothing.
        Dim lResult As Boolean?
        ChildStructureIdentical(aNodeA, aNodeB, lResult)
        Return lResult
    End Function

    Private Sub ChildStructureIdentical(aNodeA As ComponentTreeNode, aNodeB As ComponentTreeNode, ByRef aReturnValue As Boolean?)

        If aReturnValue.HasValue Then
            Exit Sub
        End If

        'create a list of nodes which are different
        If aNodeA.Childs.Except(aNodeB.Childs, ComponentNodeComparer).Any OrElse aNodeB.Childs.Except(aNodeA.Childs, ComponentNodeComparer).Any Then
            aReturnValue = False
        Else

            'process child by child and compare the child elements also
            For Each lNodeA In aNodeA.Childs

                Dim lNodeB = aNodeB.Childs.FirstOrDefault(Function(x) x.Data.ID.Value = lNodeA.Data.ID.Value)
                If lNodeB Is Nothing Then
                    aReturnValue = False
                    Exit Sub
                Else
                    Dim lChildResult As Boolean? = Nothing
                    ChildStructureIdentical(lNodeA, lNodeB, lChildResult)
                    If Not lChildResult.GetValueOrDefault Then
                        aReturnValue = False
                        Exit Sub
                    End If
                End If
            Next

            aReturnValue = True
        End If

    End Sub


    Private Shared Sub GetChildComponents(ByVal aParentNode As ComponentTreeNode, ByVal aComponentFlatList As List(Of ComponentFullDTO), Optional aOrderByQuantity As Boolean = False)

        Dim lChildNodes = aParentNode.Childs
        If aOrderByQuantity Then lChildNodes = (From node As ComponentTreeNode In lChildNodes Order By node.Data.Quantity.GetValueOrDefault Descending).ToList
        For Each lChildNode In lChildNodes
            aComponentFlatList.Add(lChildNode.Data)
            Call GetChildComponents(lChildNode, aComponentFlatList, aOrderByQuantity)
        Next

    End Sub

#End Region

    Private mMergeIdenticalComponentsWithDifferentChilds As Boolean
    Private mUseAbsoluteQtyForLowerLevels As Boolean

    Private mComponentNodeComparer As ComponentTreeNodeIdBasedEqualityComparer
    Private ReadOnly Property ComponentNodeComparer As ComponentTreeNodeIdBasedEqualityComparer
        Get
            If mComponentNodeComparer Is Nothing Then
                mComponentNodeComparer = New ComponentTreeNodeIdBasedEqualityComparer()
            End If
            Return mComponentNodeComparer
        End Get
    End Property

    Private mAllergenComparer As AllergenIdBasedEqualityComparer
    Private ReadOnly Property AllergenComparer As AllergenIdBasedEqualityComparer
        Get
            If mAllergenComparer Is Nothing Then
                mAllergenComparer = New AllergenIdBasedEqualityComparer()
            End If
            Return mAllergenComparer
        End Get
    End Property


End Class
End Namespace
