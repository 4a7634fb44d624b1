Imports RnD.Model
Imports RnD.Model.Belmebex

Namespace API.Procedures
    ''' <summary>
    ''' Allergens can be gathered from the flat component list or declared on a tree node.
    ''' FromComponentFlatList builds that node from the same list type.
    ''' </summary>
    Public Interface IComponentListTreeProcedures
        Function FromComponentFlatList(aComponentFlatList As ISpecificationComponentList) As IComponentTreeNode

        ''' <summary>
        ''' Gets all the allergens of a component list and all of its components
        ''' </summary>
        ''' <param name="aComponents"></param>
        ''' <returns></returns>
        Function GetAllAllergens(aComponents As ISpecificationComponentList) As List(Of IAllergen)

        ''' <summary>
        ''' Declares all the allergens in a component tree node.
        ''' </summary>
        ''' <param name="aComponentNode"></param>
        ''' <param name="aInheritChildAllergens"></param>
        ''' <returns></returns>
        Function DeclareAllergens(aComponentNode As IComponentTreeNode, Optional aInheritChildAllergens As Boolean = False) As List(Of IAllergen)
    End Interface
End Namespace
