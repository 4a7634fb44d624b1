' Keeps specification values in one static dictionary shared by all instances and in a
' per-instance dictionary. The per-instance copy lets ClearCache remove only the keys this
' instance added. SetValue succeeds only for keys new to the shared cache.
Imports System.Collections.Concurrent
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications

Namespace Helpers
Public Class SpecificationCache
	Implements ISpecificationCache

	Private _sessionCache As New ConcurrentDictionary(Of String, Object)()
	Private Shared _sharedCache As New ConcurrentDictionary(Of String, Object)()

	Public Function SetValue(key As String, value As Object) As Boolean Implements ISpecificationCache.SetValue
		If _sharedCache.TryAdd(key, value) Then
			Return _sessionCache.TryAdd(key, value)
		End If
		Return False
	End Function

	Public Sub ClearCache() Implements ISpecificationCache.ClearCache
		Dim lRemovedValue As Object = Nothing
		For Each lItem As KeyValuePair(Of String, Object) In _sessionCache
			_sharedCache.TryRemove(lItem.Key, lRemovedValue)
		Next
		_sessionCache.Clear()
	End Sub
End Class
End Namespace
