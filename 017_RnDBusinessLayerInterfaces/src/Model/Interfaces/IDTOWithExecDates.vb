' Adds nullable execution start and end timestamps, with time-zone offset, to a DTO.
Namespace Model.Interfaces
    Public Interface IDTOWithExecDates
#Region "Properties"

        Property ExecutionStartDate() As DateTimeOffset?
        Property ExecutionEndDate() As DateTimeOffset?

#End Region

    End Interface
End Namespace
