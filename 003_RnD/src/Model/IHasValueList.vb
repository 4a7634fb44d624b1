' Objects that carry a list of value list items, which can be read and replaced.
Imports RnD.Common.Model

Namespace Model
    Namespace BaseTypes
        Public Interface IHasValueList
            Property ValueList As List(Of IValueListItem)
        End Interface
    End Namespace
End Namespace
