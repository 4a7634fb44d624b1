' Decides whether the user behind a workflow event is the EventManager application user, by
' looking up the event's user id and comparing the stored user name.
#Region "Imports"

Imports RnD.Model
Imports RnD.Model.EF

#End Region

Namespace Workflow.Tasks.Checkers
	Public Class PlannerChecker

#Region "Constructors"

		''' <summary>
		''' Private so the class is never instantiated; its only member is shared.
		''' </summary>
		Private Sub New()
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' Determines whether the user of the current <see cref="ICustomContext.Event"/> is the EventManager application user.
		''' </summary>
		Public Shared Function IsTheEventManagerTheUser(aContext As ICustomContext, aDatabaseContext As RnDConnection) As Boolean
			If (aContext Is Nothing OrElse aContext.Event Is Nothing OrElse Not aContext.Event.UserName.HasValue) Then
				Throw New Exception("The user id cannot be extracted from the custom context.")
			End If
			Dim lApplicationUser As RndvUs = aDatabaseContext.RndvUs.FirstOrDefault(Function(x) x.US = aContext.Event.UserName.Value)
			' An unknown user id raises an exception rather than returning False.
			If (lApplicationUser Is Nothing) Then
				Throw New Exception($"The application user with ID {aContext.Event.UserName.Value} does not exist.")
			End If
			Return lApplicationUser.USERNAME = "EventManager"
		End Function

#End Region

	End Class
End Namespace
