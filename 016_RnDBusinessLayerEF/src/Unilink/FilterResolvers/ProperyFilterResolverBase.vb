' Narrows a collection of IHasId objects by key/value property filters and turns what remains into
' a key dictionary. Subclasses supply a filter function for each key and the two ways of building
' a key.
Imports RnD.Common.Interfaces

Namespace Unilink.FilterResolvers
  Public MustInherit Class ProperyFilterResolverBase(Of T As {Class, IHasId})
    ''' <summary>
    ''' Must be filled before RezolveFiltering runs, because ExecuteQueryFilters reads it.
    ''' RezolveFiltering then replaces it with the result.
    ''' </summary>
    Protected PropertyFilters As Dictionary(Of String, String)

    Protected MustOverride ReadOnly Property FilterExpressions As Dictionary(Of String, Func(Of IEnumerable(Of T), String, IEnumerable(Of T)))

    Public Function RezolveFiltering(aObjectProvider As IEnumerable(Of T)) As Dictionary(Of String, String)
      PropertyFilters = ExecuteQueryFilters(aObjectProvider)
      Return PropertyFilters
    End Function

    Public Function ExecuteQueryFilters(aObjectProvider As IEnumerable(Of T)) As Dictionary(Of String, String)
      Dim lResult = aObjectProvider.ToList()
      ' Keys with no entry in FilterExpressions are skipped, and each matching filter narrows the
      ' previous result. For example, 10 items cut to 3 by one filter and then to 1 by another
      ' give GetKeyOfObject of that item.
      For Each lPropertyFilter In PropertyFilters
        Dim lFilter As Func(Of IEnumerable(Of T), String, IEnumerable(Of T)) = Nothing
        If FilterExpressions.TryGetValue(lPropertyFilter.Key, lFilter) Then
          lResult = lFilter(lResult, lPropertyFilter.Value).ToList()
        End If
      Next

      If Not lResult Is Nothing AndAlso lResult.Count > 0 Then
        If lResult.Count = 1 Then
          Return GetKeyOfObject(lResult(0))
        Else
          Return GetKeyOfOrderedResult(lResult)
        End If
      End If

      ' No items remaining gives Nothing, so RezolveFiltering also leaves PropertyFilters as
      ' Nothing.
      Return Nothing
    End Function

    Protected MustOverride Function GetKeyOfObject(ByVal aObject As T) As Dictionary(Of String, String)

    Protected MustOverride Function GetKeyOfOrderedResult(ByVal aResult As IEnumerable(Of T)) As Dictionary(Of String, String)

    ''' <summary>
    ''' Enum.Parse here is case-sensitive and throws ArgumentException for a name that is not a
    ''' member of TEnum.
    ''' </summary>
    Public Function EnumConverter(Of TEnum)(aParameterValue As String) As TEnum
      Return CType([Enum].Parse(GetType(TEnum), aParameterValue), TEnum)
    End Function

  End Class

End Namespace
