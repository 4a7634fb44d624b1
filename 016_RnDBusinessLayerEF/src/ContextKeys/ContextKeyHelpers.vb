' Copies the context value and the five context keys from one entity onto another. The three
' public overloads cover configurational-to-configurational, operational-to-operational and
' operational-to-configurational copies. Each one sets CONTEXT itself and then hands the key copy
' to the private overload.
Imports RnD.Common.Interfaces

Namespace ContextKeys
	Public Class ContextKeyHelpers

		Public Shared Sub MapTypes(ByRef aSource As IConfigurationalEntityWithContext, aDestination As IConfigurationalEntityWithContext)
			aDestination.CONTEXT = aSource.CONTEXT
			' The cast makes the call bind to the private IHasContextKeys overload rather than
			' back to a public one.
			MapTypes(aSource, DirectCast(aDestination, IHasContextKeys))
		End Sub
		Public Shared Sub MapTypes(ByRef aSource As IOperationalEntityWithContext, aDestination As IOperationalEntityWithContext)
			aDestination.CONTEXT = aSource.CONTEXT
			MapTypes(aSource, DirectCast(aDestination, IHasContextKeys))
		End Sub
		Public Shared Sub MapTypes(ByRef aSource As IOperationalEntityWithContext, aDestination As IConfigurationalEntityWithContext)
			aDestination.CONTEXT = aSource.CONTEXT
			MapTypes(aSource, DirectCast(aDestination, IHasContextKeys))
		End Sub

		''' <summary>
		''' Overwrites the destination's keys with the source's, including null or empty values. Any
		''' key set before on the destination is lost.
		''' </summary>
		Private Shared Sub MapTypes(aSource As IHasContextKeys, aDestination As IHasContextKeys)
			aDestination.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
			aDestination.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
			aDestination.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
			aDestination.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
			aDestination.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
		End Sub
	End Class
End Namespace
