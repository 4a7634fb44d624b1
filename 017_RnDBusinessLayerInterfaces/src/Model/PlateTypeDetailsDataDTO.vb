' A plate type grid as a list of rows, each with a header string and its cells keyed by string.
Namespace Model

    Public Class PlateTypeDetailsDataDTO

        Public Sub New()
        End Sub

        Public Property Rows As List(Of PlateTypeDetailsRowDTO)

    End Class

    Public Class PlateTypeDetailsRowDTO

        Public Sub New()
        End Sub

        Public Property RowHeaderPlate As String
        Public Property Cells As Dictionary(Of String, PlateTypeWellGridDTO)

    End Class

End Namespace
