' Holds one protocol time point as plain properties with no logic. Numbers are Decimal? so an
' unset value stays Nothing, and each amount has its own free-text unit string.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model
    Public Class ProtocolTimePointDTO
        Inherits BaseDTO

        Public Property Protocol As Decimal?
        Public Property Version As Decimal?
        Public Property ProtocolColumn As Decimal?
        Public Property TimePoint As Decimal?
        Public Property TimePointUnit As String
        Public Property AllowUpfront As Decimal?
        Public Property AllowUpfrontUnit As String
        Public Property AllowOverdue As Decimal?
        Public Property AllowOverdueUnit As String

    End Class
End Namespace
