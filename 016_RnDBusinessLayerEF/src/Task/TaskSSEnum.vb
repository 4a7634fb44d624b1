Namespace Task
    ''' <summary>
    ''' Status codes (RNDV_SS.SS) a task definition's lifecycle starts from.
    ''' </summary>
    Friend Enum TaskSSEnum
        ''' <summary>
        ''' The status of a definition that has just been created (the system's prototype status).
        ''' </summary>
        TASK_DEFINITION_CREATED = 1000002
    End Enum
End Namespace
