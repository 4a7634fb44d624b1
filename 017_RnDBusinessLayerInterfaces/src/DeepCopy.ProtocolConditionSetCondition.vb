' Copies a protocol condition-set condition, either into a new object or onto an existing target.
' The copied values are the protocol, version and row it belongs to, plus the condition set,
' condition, condition sequence and value.
Partial Public Class DeepCopy

    ''' <summary>
    ''' A null source yields Nothing; otherwise all seven values are set on a new object.
    ''' </summary>
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.ProtocolConditionSetConditionDTO) As BusinessLayer.Interfaces.Model.ProtocolConditionSetConditionDTO
        If source Is Nothing Then Return Nothing
        Dim result As New BusinessLayer.Interfaces.Model.ProtocolConditionSetConditionDTO With
                {
                    .Protocol = source.Protocol,
                    .Version = source.Version,
                    .ProtocolRow = source.ProtocolRow,
                    .ConditionSet = source.ConditionSet,
                    .Condition = source.Condition,
                    .ConditionSequence = source.ConditionSequence,
                    .Value = source.Value
                }
        Return result
    End Function
    ''' <summary>
    ''' Counter handling comes first, so a break returns Nothing even when both arguments are
    ''' present. Only after that are nulls checked and the seven values written.
    ''' </summary>
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.ProtocolConditionSetConditionDTO, target As BusinessLayer.Interfaces.Model.ProtocolConditionSetConditionDTO, ParamArray counter As Integer()) As BusinessLayer.Interfaces.Model.ProtocolConditionSetConditionDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.Protocol = source.Protocol
        target.Version = source.Version
        target.ProtocolRow = source.ProtocolRow
        target.ConditionSet = source.ConditionSet
        target.Condition = source.Condition
        target.ConditionSequence = source.ConditionSequence
        target.Value = source.Value
        Return target
    End Function
End Class
