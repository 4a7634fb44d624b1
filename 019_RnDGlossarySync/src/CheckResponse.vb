Imports RnD.Common.Enums

''' <summary>
''' The outcome of checking one object for synchronisation: its status and, where it cannot be
''' transferred, why.
''' </summary>
Public Class CheckResponse

    Public Sub New(aStatus As SynchronisationStatus, aMessage As String)
        Status = aStatus
        Message = aMessage
    End Sub

    Public ReadOnly Property Status As SynchronisationStatus

    Public ReadOnly Property Message As String

End Class
