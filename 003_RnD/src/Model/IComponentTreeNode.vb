' Defines a tree node that pairs an ISpecificationComponent with its child nodes.
Namespace Model
    Public Interface IComponentTreeNode
        Property Data As ISpecificationComponent
        Property Childs As List(Of IComponentTreeNode)
    End Interface
End Namespace
