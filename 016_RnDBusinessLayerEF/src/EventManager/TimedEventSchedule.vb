' Describes a timed event's id, run time and description, plus whether its schedule entry is
' created or updated, or deleted.
Namespace EventManager

    Public Class TimedEventSchedule

        Public Property EventId As Decimal

        Public Property ExecutionDate As DateTimeOffset

        Public Property Description As String

        Public Property Operation As TimedEventSchedulingOperation

        Public Enum TimedEventSchedulingOperation
            CreateOrUpdate = 0
            Delete = 1
        End Enum

    End Class

End Namespace
