' Declares creation of a study DTO from an optional protocol id and version, a task type, a task
' and task filters.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Study
    Public Interface IStudy
        Function Create(ByVal aProtocolId As Decimal?, ByVal aProtocolVersion As Decimal?, ByVal taskType As String, ByVal task As String, ByVal taskFilterDtos As List(Of TaskFilterDTO)) As StudyFullDTO

    End Interface
End Namespace
