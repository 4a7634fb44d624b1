' One named property value of an equipment version, keyed by EQ, Version and PropertyName, held
' either as a string in CharNumValue or as a date in DateValue, beside a PropertyType.
Imports RnD.Common.Enums
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Model
Public Class EquipmentProperty
    Public Sub New()
    End Sub

    <Required>
    <MaxRangeDecimal(12)>
    Public Property EQ As Decimal?

    <Required>
    <MaxRangeDecimal(12)>
    Public Property Version As Decimal?

    <Required>
    <MaxLength(20)>
    Public Property PropertyName As String

    <MaxLength(2000)>
    Public Property CharNumValue As String

    Public Property DateValue As DateTimeOffset?

    Public Property PropertyType As EquipmentPropertyType
End Class
End Namespace
