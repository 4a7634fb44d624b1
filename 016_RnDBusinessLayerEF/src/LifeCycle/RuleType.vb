' Two rule kinds, status transitions and new-version creation; StatusTransition is zero.
Namespace LifeCycle
Public Enum RuleType
    StatusTransition
    CreateNewVersion
End Enum
End Namespace
