' Adds a parent ID and version to the inherited component ID and name, along with four optional
' numeric limits and a unit capped at 80 characters by MaxLength.
Imports System.ComponentModel.DataAnnotations

Namespace Model
Public Class MeasurementRangesDTO
    Inherits ComponentDTO

#Region "private variables"
    Private _ParentId As Decimal
    Private _ParentVersion As Decimal

#End Region
#Region "public properties"

    Public Property ParentId As Decimal
        Get
            Return _ParentId
        End Get
        Set(value As Decimal)
            _ParentId = value
        End Set
    End Property

    Public Property ParentVersion As Decimal
        Get
            Return _ParentVersion
        End Get
        Set(value As Decimal)
            _ParentVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Each of these may be Nothing, meaning that limit is not set; nothing in this class enforces
    ''' an order between them.
    ''' </summary>
    Public Property LDtct As Nullable(Of Double)
    Public Property LDtrm As Nullable(Of Double)
    Public Property HDtrm As Nullable(Of Double)
    Public Property HDtct As Nullable(Of Double)

    <MaxLength(80)>
    Public Property Unit As String

#End Region
End Class

End Namespace
