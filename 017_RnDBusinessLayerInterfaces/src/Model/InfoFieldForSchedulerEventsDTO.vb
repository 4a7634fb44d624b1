' Holds an info field's ID, text value and node number for locating its parent.
Namespace Model

    Public Class InfoFieldForSchedulerEventsDTO
        Public Property ID As Decimal?
        Public Property InfoFieldValue As String

        ' required keys for parent search
        Public Property InfoFieldNodeNumber As Decimal?
    End Class

End Namespace
