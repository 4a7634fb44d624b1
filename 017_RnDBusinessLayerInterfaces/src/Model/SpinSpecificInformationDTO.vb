' Carries a spin control's Min and Max as text, plus a decimal step.
Imports RnD.Common.Interfaces

Namespace Model
    Public Class SpinSpecificInformationDTO
        Inherits BaseDTO

        Public Property Min As String
        Public Property Max As String
        Public Property SpinStep As Decimal

    End Class
End Namespace
