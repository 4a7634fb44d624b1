' Copies a creation counter's ID, Version and Counter, either into a new instance or into a given
' target after the HandleCounter and ShouldBreak check.
Partial Public Class DeepCopy 
    Public Shared Function Copy(ByVal source As Model.CreationCounterDTO) As Model.CreationCounterDTO
        If source Is Nothing Then Return Nothing
        Dim result As New Model.CreationCounterDTO With { _
            .ID = source.ID,
            .Version = source.Version,
            .Counter = source.Counter
        }
        Return result
    End Function

	''' <summary>
	''' Returns Nothing when ShouldBreak stops it or either argument is Nothing; otherwise returns
	''' target itself with its three properties overwritten.
	''' </summary>
	Public Shared Function Copy(ByVal source As Model.CreationCounterDTO, ByVal target As Model.CreationCounterDTO, ParamArray counter() As Integer) As Model.CreationCounterDTO
		counter = HandleCounter(counter)
		If ShouldBreak(counter) Then Return Nothing

        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.ID = source.ID
        target.Version = source.Version
        target.Counter = source.Counter
        Return target
    End Function

End Class
