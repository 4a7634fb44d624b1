' Declares a lookup of components by short description, returning a list.
Imports RnD.Model.Belmebex

Namespace API.Procedures
    Public Interface IComponentProcedures

        Function GetComponent(aComponentShortDescription As String) As List(Of Component)

    End Interface
End Namespace
