' Represents one protocol row: a current sample type number, the condition set's short
' description, and the cell profiles and sample types for that row.
Imports RnD.Common.Interfaces
Namespace Model
Public Class ProtocolRowDTO
    Inherits BaseDTO

    Public Property CurrentSampleTypeNumber As Decimal

    Public Property ConditionSetShortDescription As String

    Public Property CellInfoProfiles As IEnumerable(Of ProtocolCellInfoProfileDTO)
    Public Property CellParameterProfiles As IEnumerable(Of ProtocolCellParameterProfileDTO)
    Public Property CellSampleTypes As IEnumerable(Of ProtocolCellSampleTypeFullDTO)

End Class
End Namespace
