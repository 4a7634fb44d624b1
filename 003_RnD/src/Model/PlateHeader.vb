' Holds plate row and column labels. The constructor starts both as empty lists, so they are never
' Nothing unless reassigned.
Imports RnD.Common.CustomFunctions

Namespace Model
Public Class PlateHeader
    Implements IPlateHeader

    Public Sub New()
        Rows = New List(Of String)
        Columns = New List(Of String)
    End Sub

    Public Property Rows As List(Of String) Implements IPlateHeader.Rows
    Public Property Columns As List(Of String) Implements IPlateHeader.Columns
End Class
End Namespace
