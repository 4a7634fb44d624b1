' Groups the rolled-up component tree nodes that belong to one material, identified by its unique
' ID. The list starts empty.
Namespace FWB.Model

    Public Class RolledupComponentsListHelperDTO

        Public Sub New(aMaterialUniqueId As Decimal)

            RolledupComponents = New List(Of RolledupComponentsIdentifierWithValueDTO)
            MaterialUniqueID = aMaterialUniqueId
        End Sub
        Public Property MaterialUniqueID As Decimal

        Public Property RolledupComponents As List(Of RolledupComponentsIdentifierWithValueDTO)

    End Class

End Namespace
