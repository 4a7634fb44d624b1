' Link row tying an equipment type (EQ_TP) to a parent given by ParentId and ParentVersion, with
' its place in order exposed as Sequence through IDTOWithSequence and a per-link AllowModify.
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports System.ComponentModel.DataAnnotations

Namespace Model
Public Class EquipmentTypeLinkDTO
    Inherits BaseDTO
    Implements IDTOWithSequence

    Public Sub New()
        MyBase.New()
    End Sub

    <Required>
    <MaxRangeDecimal(12)>
    Public Property ParentId() As Decimal?
    <Required>
    <MaxRangeDecimal(12)>
    Public Property ParentVersion As Decimal?
    ''' <summary>
    ''' The only id here with neither Required nor a range attribute, so it may stay null.
    ''' </summary>
    Public Property SecondaryId() As Decimal?
    <Required>
    <MaxRangeDecimal(12)>
    Public Property EQ_TP() As Decimal?
    Public Property Sequence As Decimal? Implements IDTOWithSequence.Sequence
    <MaxLength(20)>
    Public Property ShortDescription() As String
    <MaxLength(80)>
    Public Property Description() As String

    Public Property AllowModify As AllowModify
End Class
End Namespace
