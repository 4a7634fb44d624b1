' Copies a study time point, either into a new instance or into an existing target after the
' HandleCounter and ShouldBreak check. Both overloads assign the same eight properties directly.
Partial Public Class DeepCopy 
    Public Shared Function Copy(ByVal source As Model.StudyTimePointDTO) As Model.StudyTimePointDTO
        If source Is Nothing Then Return Nothing
        ' Each amount is copied together with its own unit property, so TimePoint, AllowUpfront
        ' and AllowOverdue keep the units they had in source.
        Dim result As New Model.StudyTimePointDTO With { _
            .Study = source.Study,
            .TimePointNode = source.TimePointNode,
            .TimePoint = source.TimePoint,
            .TimePointUnit = source.TimePointUnit,
            .AllowUpfront = source.AllowUpfront,
            .AllowUpfrontUnit = source.AllowUpfrontUnit,
            .AllowOverdue = source.AllowOverdue,
            .AllowOverDueUnit = source.AllowOverDueUnit
        }
        Return result
    End Function

	''' <summary>
	''' Returns Nothing and leaves target untouched when ShouldBreak stops it or either argument is
	''' Nothing; otherwise returns target itself.
	''' </summary>
	Public Shared Function Copy(ByVal source As Model.StudyTimePointDTO, ByVal target As Model.StudyTimePointDTO, ParamArray counter() As Integer) As Model.StudyTimePointDTO
		counter = HandleCounter(counter)
		If ShouldBreak(counter) Then Return Nothing

        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.Study = source.Study
        target.TimePointNode = source.TimePointNode
        target.TimePoint = source.TimePoint
        target.TimePointUnit = source.TimePointUnit
        target.AllowUpfront = source.AllowUpfront
        target.AllowUpfrontUnit = source.AllowUpfrontUnit
        target.AllowOverdue = source.AllowOverdue
        target.AllowOverDueUnit = source.AllowOverDueUnit
        Return target
    End Function

End Class
