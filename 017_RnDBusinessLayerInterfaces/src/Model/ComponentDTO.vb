' Base DTO with a nullable component ID limited by MaxRangeDecimal(12) and a name capped at 20
' characters by MaxLength.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Namespace Model
Public Class ComponentDTO
    Inherits BaseDTO
#Region "public properties"

    <MaxRangeDecimal(12)>
    Public Property ID As System.Nullable(Of Decimal)

    <MaxLength(20)>
    Public Property ComponentName As String

#End Region
End Class
End Namespace
