' Describes a context record: optional numeric id, description, a filter type of at most one
' character, custom function name and active flag, each bounded by its validation attribute, with
' AccessRight marked PreventCustomExport.
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes

Namespace Model
    Public Class ContextDTO
        Inherits BaseDTO

#Region "Properties"
        <MaxRangeDecimal(12)>
        Public Property Context As Decimal?
        <MaxLength(80)>
        Public Property Description As String
        <MaxLength(1)>
        Public Property FilterType As String
        <MaxLength(80)>
        Public Property CustomFunction As String
        Public Property Active As NullableBool
#End Region
        <PreventCustomExport>
        Public Property AccessRight As AccessRight
    End Class
End Namespace
