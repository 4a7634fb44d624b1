' Extends the shared assign-objects result with a list of assigned item strings, which starts
' empty.
Namespace Model

    Public Class AssignObjectToRequestResponseDTO
        Inherits Global.RnD.Common.Interfaces.AssignObjectsResultDTO

        Public AssignedItems As New List(Of String)()
    End Class
End Namespace
