' Four code-mask kinds; ChildBaseCodeMask is the default zero value.
Namespace Common
Public Enum CodeMaskType
    ChildBaseCodeMask
    BaseCodeMask
    BaseCustomCodeMask
    DefaultCodemask
End Enum
End Namespace
