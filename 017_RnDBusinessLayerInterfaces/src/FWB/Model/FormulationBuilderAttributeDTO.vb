' Style and value strings start empty rather than Nothing, and MaxLength caps Value at 2000.
Imports System.ComponentModel.DataAnnotations

Namespace FWB.Model
    Public Class FormulationBuilderAttributeDTO
        Public CellStyle As String = String.Empty
        Public RowStyle As String = String.Empty
        <MaxLength(2000)>
        Public Value As String = String.Empty
    End Class
End Namespace
