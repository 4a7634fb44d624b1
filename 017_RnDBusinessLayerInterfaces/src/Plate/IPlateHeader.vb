' Declares a plate header as two lists of row and column labels.
Namespace Plate

    Public Interface IPlateHeader
        Property Rows As List(Of String)
        Property Columns As List(Of String)
    End Interface

End Namespace
