Imports RnD.Common.Interfaces

Partial Public Class NewPpsgRowHistorySetter
    Implements IHistorySetter

    ''' <summary>
    ''' A row added in this unit is told by its cells' "added" entries (NewPpsgCellHistorySetter);
    ''' the row itself writes no entry. It needs no session.
    ''' </summary>
    Public Sub SetAddWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetAddWhatString
        aEntity.EnableHistory = False
    End Sub

    Public Sub SetUpdateWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetUpdateWhatString
        aEntity.EnableHistory = False
    End Sub

    Public Sub SetRemoveWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetRemoveWhatString
        aEntity.EnableHistory = False
    End Sub
End Class
