' Carries a numeric ID and a short description as plain public fields.
Namespace Belmebex.Model
    Public Class BomUsageDTO

        Public ID As Decimal

        Public ShortDescription As String

    End Class
End Namespace
