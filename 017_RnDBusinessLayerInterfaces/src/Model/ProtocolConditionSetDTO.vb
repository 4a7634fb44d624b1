' Carries one protocol condition set, keyed by nullable protocol, version, row and condition-set
' numbers, plus a description.
Imports RnD.Common.Interfaces

Namespace Model
Public Class ProtocolConditionSetDTO
    Inherits BaseDTO

    Public Property Protocol As Decimal?
    Public Property Version As Decimal?
    Public Property ProtocolRow As Decimal?
    Public Property ConditionSet As Decimal?
    Public Property Description As String

End Class
End Namespace
