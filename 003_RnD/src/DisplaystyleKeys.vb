' Display style keys, most of them a base style paired with its Highlight variant; Disabled and
' DisabledImage have no pair.
Option Explicit On
Option Strict On

Public Enum DisplaystyleKeys
    Editable
    EditableHighlight
    Disabled
    AdditionalInformation
    AdditionalInformationHighlight
    Indicator
    IndicatorHighlight
    DisabledImage
    Reference
    ReferenceHighlight
    Warning
    WarningHighlight
End Enum
