' Reports one step of a synchronisation: progress, a status, the item of type T being synchronised
' and a message, all set by the single constructor.
Imports RnD.Common.Enums

Namespace Model
	Public Class SynchronizationFeedbackDTO(Of T)
		Property Progress As Double
		Property Status As SynchronizationProgressStatus
		Property SyncDTO As T
		Property Message As String
		Public Sub New(ByVal aProgress As Double, aStatus As SynchronizationProgressStatus, aSyncDTO As T, aMessage As String)
			Progress = aProgress
			Status = aStatus
			SyncDTO = aSyncDTO
			Message = aMessage
		End Sub
	End Class
End Namespace
