Imports RnD.Belmebex.EF.ComponentList
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports Xunit

Public Class Part020ComponentListTests

    Private Shared Function Item(aId As Decimal, aIdentifier As Decimal, aParent As Decimal?, aQuantity As Decimal, ParamArray aAllergenIds As Decimal()) As ComponentFullDTO
        Return New ComponentFullDTO With {.ID = aId, .Identifier = aIdentifier, .ParentIdentifier = aParent, .Quantity = aQuantity,
                                          .Allergens = aAllergenIds.Select(Function(x) New AllergenDTO With {.ID = x}).ToList(),
                                          .DirectAllergens = New List(Of AllergenDTO)}
    End Function

    ''' <summary>
    ''' Exploding a component of a component list: its children take its place, rescaled so that they make up
    ''' its quantity; a child that is already on that level is merged into it with its allergens.
    ''' </summary>
    <Fact>
    Public Sub ExplodedComponentIsReplacedByItsRescaledChildren()
        Dim lTree As New ComponentListTree(Nothing)
        Dim lRoot = lTree.FromComponentFlatList(New List(Of ComponentFullDTO) From {
            Item(10, 1, Nothing, 50), Item(20, 2, 1, 2, 7), Item(30, 3, 1, 3), Item(20, 4, Nothing, 10)})

        Call New ComponentExploder(lTree).ExplodeComponent(lRoot, 1)

        Dim lList = lTree.ToComponentFlatList(lRoot)
        Assert.Equal({30D, 20D}, lList.Select(Function(x) x.ID.Value))
        Assert.Equal(30D, lList(0).Quantity.Value)
        Assert.Null(lList(0).ParentIdentifier)
        Assert.Equal(30D, lList(1).Quantity.Value)
        Assert.Equal({7D}, lList(1).Allergens.Select(Function(x) x.ID.Value))
    End Sub

    ''' <summary>
    ''' Declaring a component list: the declared components of a level are scaled to make up 100; the others keep their quantity.
    ''' </summary>
    <Fact>
    Public Sub DeclaredComponentsAreRecalculatedTo100()
        Dim lTree As New ComponentListTree(Nothing)
        Dim lItems As New List(Of ComponentFullDTO) From {Item(10, 1, Nothing, 30), Item(20, 2, Nothing, 20), Item(30, 3, Nothing, 50)}
        lItems(0).Declared = True
        lItems(1).Declared = True

        lTree.RecalculateTo100(lTree.FromComponentFlatList(lItems))

        Assert.Equal({60D, 40D, 50D}, lItems.Select(Function(x) x.Quantity.Value))
    End Sub

    ''' <summary>
    ''' Looking for the same component with child differences checked: a component whose match has an extra child is
    ''' not the same.
    ''' </summary>
    <Fact>
    Public Sub FindSameComponent_RejectsAMatchWithMoreChildren()
        Dim lTree As New ComponentListTree(Nothing)
        Dim lRootA = lTree.FromComponentFlatList(New List(Of ComponentFullDTO) From {Item(10, 1, Nothing, 100), Item(20, 2, 1, 100)})
        Dim lRootB = lTree.FromComponentFlatList(New List(Of ComponentFullDTO) From {Item(10, 1, Nothing, 100), Item(20, 2, 1, 50), Item(30, 3, 1, 50)})

        Assert.Null(lTree.FindSameComponent(lRootA.Childs(0), lRootB.Childs, False))
        Assert.Same(lRootB.Childs(0), lTree.FindSameComponent(lRootB.Childs(0), lRootB.Childs, False))
    End Sub

End Class
