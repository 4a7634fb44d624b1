' Holds two string lists: validation types and measurement range limits.
Namespace Model
Public Class MeasurementRangesLimitsDTO
    Public Property ValidationTypes As List(Of String)
    Public Property MeasurementRangeLimits As List(Of String)
End Class
End Namespace
