' Builds a partial-response dictionary of the properties that differ between two object graphs.
' GetUpdatedProperties compares the old and new objects and adds a PartialResponse flag. For each
' difference, it asks GetMapObject to resolve the difference's dotted property path against the
' new object and stores the value found there as JSON. GetMapObject recurses one path segment at a
' time and steps into lists by bracketed index.
Imports System.Text.RegularExpressions
Imports KellermanSoftware.CompareNetObjects
Imports Newtonsoft.Json
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Helpers
	Public Class ResponseHelper

		Public Shared Function GetUpdatedProperties(aOldObject As Object, aNewObject As Object) As Dictionary(Of String, Object)
			Dim lResult As ComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(Object)).Compare(aOldObject, aNewObject)
			Dim lUpdatedProperties = New Dictionary(Of String, Object)()

			' The flag is stored as the JSON text true, matching the serialized property values
			' added below.
			lUpdatedProperties.Add("PartialResponse", JsonConvert.SerializeObject(True))

			For Each lDifference As Difference In lResult.Differences
				Dim mapProperty As String = GetMapObject(aNewObject, lDifference.PropertyName)
				lUpdatedProperties.Add(lDifference.PropertyName, mapProperty)
			Next
			Return lUpdatedProperties
		End Function

		Private Shared Function GetMapObject(aObject As Object, aPropertyName As String) As String
			Dim lElementIndex As Integer

			If aObject Is Nothing Then
				Return Nothing
			End If

			' For a path such as Items[2].Name, the segment Items[2] is split off and Name is
			' resolved recursively on element 2.
			Dim lIndex As Integer = aPropertyName.IndexOf(New String({"."c}))
			Dim lPartialObjectPropertyName As String = Nothing

			If lIndex > -1 Then
				Dim lPropertyName As String = aPropertyName.Substring(0, lIndex)
				lPartialObjectPropertyName = aPropertyName.Substring(lIndex + 1)

				Dim index As String = Regex.Match(lPropertyName, "(?<=\[)(\d+)(?=\])").Value

				If (Not String.IsNullOrEmpty(index)) AndAlso Not String.IsNullOrWhiteSpace(index) AndAlso Not Integer.TryParse(index, lElementIndex) Then
					Throw New NotSupportedException("Index is not a number.")
				End If

				lPropertyName = Regex.Replace(lPropertyName, "\[(\d+)\]", String.Empty)

				Dim lObjectValue = aObject.GetType().GetProperty(lPropertyName).GetValue(aObject)

				If GetType(ValueList(Of ValueListBaseDTO)).IsAssignableFrom(lObjectValue.GetType()) Then
					Return GetMapObject(CType(lObjectValue, ValueList(Of ValueListBaseDTO)), lPartialObjectPropertyName)
				ElseIf GetType(System.Collections.IEnumerable).IsAssignableFrom(lObjectValue.GetType()) Then
					' Without a bracketed index lElementIndex stays 0, so an enumerable value
					' resolves to its first element.
					Return GetMapObject(CType(lObjectValue, IEnumerable).Cast(Of Object)().ElementAtOrDefault(lElementIndex), lPartialObjectPropertyName)
				End If

				Return GetMapObject(lObjectValue, lPartialObjectPropertyName)
			Else
				' On the last segment, any reflection or serialization failure is logged at debug
				' level and yields Nothing instead of an exception.
				Try
					Dim lLastIndex As String = Regex.Match(aPropertyName, "(?<=\[)(\d+)(?=\])").Value
					Dim lLastValue = aObject.[GetType]().GetProperty(Regex.Replace(aPropertyName, "\[(\d+)\]", String.Empty)).GetValue(aObject)
					If Not String.IsNullOrEmpty(lLastIndex) AndAlso Integer.TryParse(lLastIndex, lElementIndex) AndAlso TypeOf lLastValue Is IEnumerable Then
						lLastValue = CType(lLastValue, IEnumerable).Cast(Of Object)().ElementAtOrDefault(lElementIndex)
					End If
					Return JsonConvert.SerializeObject(lLastValue)
				Catch ex As Exception
					LogManager.GetLogger(GetType(ResponseHelper)).Debug(ex.Message)
					Return Nothing
				End Try
			End If
		End Function
	End Class
End Namespace
