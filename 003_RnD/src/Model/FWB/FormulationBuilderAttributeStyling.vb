' Holds the cell and row style strings; the constructor starts both as String.Empty, not Nothing.
Namespace Model.FWB
Public Class FormulationBuilderAttributeStyling
    Public Cell As String
    Public Row As String

    Public Sub New()
        Me.Cell = String.Empty
        Me.Row = String.Empty
    End Sub
End Class
End Namespace
