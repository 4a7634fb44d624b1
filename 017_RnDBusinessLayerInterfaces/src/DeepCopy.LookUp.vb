' Copies LookUpDTO values either into a new object or into an existing target. Sequence, the two
' value fields, LocalizedValues and LookUp are each assigned directly, with no nested copying.
Partial Public Class DeepCopy

    ''' <summary>
    ''' A null source gives Nothing, not an empty lookup.
    ''' </summary>
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.LookUpDTO) As BusinessLayer.Interfaces.Model.LookUpDTO
        If source Is Nothing Then Return Nothing
        Dim result As New BusinessLayer.Interfaces.Model.LookUpDTO With
                {
                    .Sequence = source.Sequence,
                    .Value_F = source.Value_F,
                    .Value_S = source.Value_S,
                    .LocalizedValues = source.LocalizedValues,
                    .LookUp = source.LookUp
                }
        Return result
    End Function
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.LookUpDTO, target As BusinessLayer.Interfaces.Model.LookUpDTO, ParamArray counter As Integer()) As BusinessLayer.Interfaces.Model.LookUpDTO
        counter = HandleCounter(counter)
        ' A break from ShouldBreak, or a null source or target, returns Nothing and leaves target
        ' as it was.
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.Sequence = source.Sequence
        target.Value_F = source.Value_F
        target.Value_S = source.Value_S
        target.LocalizedValues = source.LocalizedValues
        target.LookUp = source.LookUp
        Return target
    End Function
End Class
