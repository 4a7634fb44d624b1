' Turns a flat list of specification components into a tree linked by ParentIdentifier and
' collects allergens from components or subtrees. FromComponentFlatList makes an empty root node,
' hangs every parentless component under it, and lets the recursive AddChildNodes attach
' descendants. DeclareAllergens walks such a tree. Both GetAllAllergens overloads merge
' DirectAllergens and Allergens, and every merge uses one lazily created comparer that matches
' allergens by ID.
Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Model
Imports RnD.Model.Helpers
Imports RnD.Model.Belmebex

Class ComponentListTreeProcedures
  Inherits Procedure
  Implements IComponentListTreeProcedures

  Private mAllergenComparer As AllergenIdBasedEqualityComparer
  Private mComponentNodeComparer As ComponentTreeNodeIdBasedEqualityComparer

  Public Sub New(ByVal aBusinessFactorySession As BusinessObjectFactory)
    MyBase.New(aBusinessFactorySession)
  End Sub

  ''' <summary>
  ''' Created on first use and then reused for the life of this instance; AllergenComparer below
  ''' works the same way.
  ''' </summary>
  Private ReadOnly Property ComponentNodeComparer As ComponentTreeNodeIdBasedEqualityComparer
    Get
      If mComponentNodeComparer Is Nothing Then
        mComponentNodeComparer = New ComponentTreeNodeIdBasedEqualityComparer
      End If
      Return mComponentNodeComparer
    End Get
  End Property

  Private ReadOnly Property AllergenComparer As AllergenIdBasedEqualityComparer
    Get
      If mAllergenComparer Is Nothing Then
        mAllergenComparer = New AllergenIdBasedEqualityComparer
      End If
      Return mAllergenComparer
    End Get
  End Property


  ''' <summary>
  ''' Returns the tree node according to a list of components
  ''' </summary>
  Public Function FromComponentFlatList(aComponentFlatList As ISpecificationComponentList) As IComponentTreeNode Implements Global.RnD.API.Procedures.IComponentListTreeProcedures.FromComponentFlatList
    ' The returned root holds no component of its own; when the input is Nothing it is returned
    ' with no children.
    Dim lResult As New ComponentTreeNode
    If aComponentFlatList IsNot Nothing Then
      Dim lRootNodes As List(Of ISpecificationComponent) = aComponentFlatList.Components.Where(Function(x) Not x.ParentIdentifier.HasValue).ToList

      For Each lComponent In lRootNodes
        ' Add components to build the tree in recursion
        Dim lTreeNode As IComponentTreeNode = New ComponentTreeNode(lComponent)
        AddChildNodes(lTreeNode, aComponentFlatList.Components)

        lResult.Childs.Add(lTreeNode)
      Next

    End If

    Return lResult
  End Function

  Private Function GetAllAllergens(aComponent As ISpecificationComponent) As List(Of IAllergen)
    Dim lResult = New List(Of IAllergen)
    ' Merges direct and other allergens with duplicates removed by ID, for example direct {1,2}
    ' and other {2,3} give {1,2,3}.
    Return lResult.Union(aComponent.DirectAllergens, AllergenComparer).Union(aComponent.Allergens, AllergenComparer).Distinct(AllergenComparer).ToList
  End Function

  Public Function DeclareAllergens(aComponentNode As IComponentTreeNode, Optional aInheritChildAllergens As Boolean = False) As List(Of IAllergen) Implements IComponentListTreeProcedures.DeclareAllergens
    Dim lResult As New List(Of IAllergen)
    ' Reads aComponentNode.Data, so the node passed in must carry a component.
    lResult = GetAllAllergens(aComponentNode.Data)
    If aInheritChildAllergens Then
      For Each lchild In aComponentNode.Childs
        ' Each child's result already contains its whole subtree, and the final Distinct removes
        ' allergens repeated across branches.
        lResult.AddRange(DeclareAllergens(lchild, True))
      Next
    End If

    Return lResult.Distinct(AllergenComparer).ToList()
  End Function


  Private Shared Sub AddChildNodes(aParentNode As IComponentTreeNode, aComponentFlatList As IReadOnlyList(Of ISpecificationComponent))
    ' The If guard keeps parentless components out before the nullable comparison. Every level
    ' rescans the whole flat list, so a component whose ParentIdentifier matches no Identifier
    ' never enters the tree.
    Dim lChildNodes As List(Of IComponentTreeNode) = aComponentFlatList.Where(Function(child) If(child.ParentIdentifier IsNot Nothing, child.ParentIdentifier = aParentNode.Data.Identifier, False)).Select(Function(child) CType(New ComponentTreeNode(child), IComponentTreeNode)).ToList

    ' Replaces any children the node already had rather than appending to them.
    aParentNode.Childs = lChildNodes
    ' Restart the process for all the child in recursive way
    lChildNodes.ForEach(Sub(childNode) AddChildNodes(childNode, aComponentFlatList))
  End Sub

  Private Function GetAllAllergens(aComponents As ISpecificationComponentList) As List(Of IAllergen) Implements IComponentListTreeProcedures.GetAllAllergens
    Dim lResult = New List(Of IAllergen)
    For Each lComponents In aComponents.Components
      ' Folds each component's allergens into the running list so that an allergen shared by
      ' several components appears once, matched by ID.
      lResult = lResult.Union(lComponents.DirectAllergens, AllergenComparer).ToList
      lResult = lResult.Union(lComponents.Allergens, AllergenComparer).ToList
    Next

    lResult = lResult.Distinct(AllergenComparer).ToList
    Return lResult
  End Function

End Class
