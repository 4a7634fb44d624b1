' Links a location to a condition set at a sequence position; all three are nullable, so any may
' be left unset.
Imports RnD.Common.Interfaces
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Enums

Namespace Model

    Public Class LocationConditionSetDTO
        Inherits BaseDTO
        Public Property Location As Decimal?
        Public Property ConditionSet As Decimal?
        Public Property Sequence As Decimal?
    End Class
End Namespace
