''' <summary>
''' A base format plus ranges, each carrying a sequence, its own format and a nullable minimum and
''' maximum with boundary strings.
''' </summary>
Public Class FormatDTO
    Public Format As String
    Public FormatRanges As List(Of VariableRangeDTO)
End Class

Public Class VariableRangeDTO
    Public Sequence As Decimal
    Public Format As String

    Public MinRange As Double?
    Public MinRangeBoundary As String

    Public MaxRange As Double?
    Public MaxRangeBoundary As String
End Class
