' Carries one history entry: a numeric ID, the changed property's name and key name, two sequence
' numbers, and the old and new values as text, each limited by a validation attribute.
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Interfaces
Imports System.ComponentModel.DataAnnotations

Namespace Model
    ''' <summary>
    ''' DTO object for histories
    ''' </summary>
    Public Class HistoryDetailsDTO
        Inherits BaseDTO

        <MaxRangeDecimal(12, 0)>
        Public Property ID As Decimal

        <MaxLength(2000)>
        Public Property PropertyName As String

        <MaxLength(2000)>
        Public Property PropertyKeyName As String

        <MaxRangeDecimal(38, 0)>
        Public Property TrSeq As Decimal

        <MaxRangeDecimal(38, 0)>
        Public Property EvSeq As Decimal

        <MaxLength(2000)>
        Public Property OldValue As String

        <MaxLength(2000)>
        Public Property NewValue As String

        ''' <summary>
        ''' True for every new instance unless a caller sets it to False.
        ''' </summary>
        Public Property Sanitize As Boolean = True

    End Class
End Namespace
