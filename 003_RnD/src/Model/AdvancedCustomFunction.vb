' Gives a custom function access to the database context of the API it was built with. The
' constructor rejects any API that does not implement IAdvancedAPI, then waits to read its context
' until DatabaseContext is first read.
Imports RnD.API
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace Model
	Public MustInherit Class AdvancedCustomFunction
		Inherits BasicCustomFunction
		Private ReadOnly mDatabaseContext As Lazy(Of RnDConnection)

		Public Sub New(ByVal aAPI As IAPI)
			MyBase.New(aAPI)

			' Avoid accessing the DbContext from the main thread, otherwise the
			'   .NET 4.0 validation code will block on table changes

			Dim advancedAPI As IAdvancedAPI = TryCast(aAPI, IAdvancedAPI)
			If advancedAPI Is Nothing Then
				Throw New BusinessException("Instance passed is not advanced API!")
			End If

			' The factory runs on the first read only, and its result is cached for every later
			' read on this instance.
			Me.mDatabaseContext = New Lazy(Of RnDConnection)(Function()
																 If advancedAPI.DatabaseContext Is Nothing Then
																	 Throw New BusinessException("Database context not present!")
																 End If

																 Return advancedAPI.DatabaseContext
															 End Function)
		End Sub

		Public ReadOnly Property DatabaseContext As RnDConnection
			Get
				Return Me.mDatabaseContext.Value
			End Get
		End Property
	End Class
End Namespace
