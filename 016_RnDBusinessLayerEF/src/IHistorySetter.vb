' Records the add, update or remove text for any IPPSGEntity; the optional dictionary carries
' extra named properties and defaults to Nothing when it is omitted.
Imports RnD.Common.Interfaces

Public Interface IHistorySetter
    Sub SetAddWhatString(Of T As IPPSGEntity)(ByVal aEntity As T, Optional ByVal aAdditionalProperties As Dictionary(Of String, Object) = Nothing)
    Sub SetUpdateWhatString(Of T As IPPSGEntity)(ByVal aEntity As T, Optional ByVal aAdditionalProperties As Dictionary(Of String, Object) = Nothing)
    Sub SetRemoveWhatString(Of T As IPPSGEntity)(ByVal aEntity As T, Optional ByVal aAdditionalProperties As Dictionary(Of String, Object) = Nothing)
End Interface
