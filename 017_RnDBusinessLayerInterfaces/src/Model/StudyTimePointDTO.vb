' Holds one time point of a study and its allowed upfront and overdue windows. Each amount is a
' nullable decimal paired with a separate unit string, and nothing here checks that an amount and
' its unit are set together.
Namespace Model
    Public Class StudyTimePointDTO : Inherits Global.RnD.Common.Interfaces.BaseDTO
        Public Property Study As System.Nullable(Of Global.System.Decimal)
        Public Property TimePointNode As System.Nullable(Of Global.System.Decimal)
        Public Property TimePoint As System.Nullable(Of Global.System.Decimal)
        Public Property TimePointUnit As String
        Public Property AllowUpfront As System.Nullable(Of Global.System.Decimal)
        Public Property AllowUpfrontUnit As String
        Public Property AllowOverdue As System.Nullable(Of Global.System.Decimal)
        Public Property AllowOverDueUnit As String
    End Class
End Namespace
