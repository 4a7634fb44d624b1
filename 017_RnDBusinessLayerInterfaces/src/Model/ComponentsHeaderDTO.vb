' Pairs a list of component headers with an integer count.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Model
Public Class ComponentsHeaderDTO
    Public Property Components As List(Of ComponentHeaderDTO)
    Public Property Count As Integer

End Class
End Namespace
