' Groups a list of components with their layout details, layout number, version and format;
' LayoutType is read-only and always Component, and Id carries the DataAnnotations Key attribute.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    Public Class ComponentListFullDTO
        Inherits BaseDTO
        Public Property Components As List(Of ComponentFullDTO)
        Public Property LayoutDetails As IEnumerable(Of LayoutDetailDTO)
        Public ReadOnly Property LayoutType As LayoutType
            Get
                Return LayoutType.Component
            End Get
        End Property
        Public Property Layout As Decimal
        Public Property LayoutVersion As Decimal
        Public Property Format As String
        <Key>
        Public Property Id As Decimal
    End Class
End Namespace
