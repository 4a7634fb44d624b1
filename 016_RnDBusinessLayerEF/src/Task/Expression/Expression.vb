' Builds a filter expression tree from task filters. The tree comes either from text such as "{1}
' and ({2} or {3})", whose braces name filters by Sequence, or, with no text, from every filter in
' list order. Filters the text never references become standalone filters; they stay outside the
' tree and are joined to it with And when rendered. Reduce drops empty-valued filters but keeps
' the operators that joined them, and Optimize packs And-joined runs of keys into KeySequence
' items. Filter objects are shared by reference with the caller, and parsing, reducing and adding
' all rewrite their Logic and Sequence.
Imports System.Collections.ObjectModel
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Task.Expression
''' <summary>
''' The expression is itself the root group. Each item's Logic is the operator that joins it to the
''' item before it, and ToString leaves out the first item's Logic.
''' </summary>
Public Class Expression
	Inherits Group

	''' <summary>
	''' Holds the operator seen most recently while parsing; it becomes the Logic of the next key,
	''' even the first key inside a following group, so "{1} or ({2})" gives {2} the Logic Or.
	''' </summary>
	Private mLastOperator As String = String.Empty
	''' <summary>
	''' Holds every filter the expression knows: the keys in the tree plus the standalone filters.
	''' </summary>
	Private mAllFilters As List(Of TaskFilterDTO)
	Private mFiltersFromExpression As New List(Of TaskFilterDTO)
	Private mStandaloneFilters As New List(Of TaskFilterDTO)

	Public Sub New(ByVal aFilters As List(Of TaskFilterDTO), Optional ByVal aExpression As String = Nothing)
		' Percent-encoded values are decoded in place, on the caller's objects, before parsing or
		' legacy setup reads them.
		aFilters.ForEach(Sub(x)
			If Not String.IsNullOrEmpty(x.Value) Then
				x.Value = Uri.UnescapeDataString(x.Value)
			End If
		End Sub)

		mAllFilters = aFilters
		If String.IsNullOrEmpty(aExpression) Then
			InitLegacyFilters(aFilters)
		Else
			Parse(aExpression)
		End If
	End Sub

	''' <summary>
	''' Wraps an existing item as the root. Nothing, or an item of another type, gives an empty
	''' expression, which is what Reduce produces when nothing is left. No filter is standalone
	''' here, so all filters are the tree's keys.
	''' </summary>
	Public Sub New(ByVal aItem As IExpressionItem)
		If TypeOf aItem Is Group Then
			AddRange(CType(aItem, Group))
		ElseIf TypeOf aItem Is KeySequence Then
			AddRange(CType(aItem, KeySequence))
		ElseIf TypeOf aItem Is Key Then
			Add(aItem)
		End If

		mAllFilters = Flat().Select(Function(item) item.TaskKey).ToList()
		mFiltersFromExpression = Flat().Select(Function(item) item.TaskKey).ToList()
	End Sub

	Public ReadOnly Property Filters As ReadOnlyCollection(Of TaskFilterDTO)
		Get
			Return mAllFilters.AsReadOnly()
		End Get
	End Property

	Public ReadOnly Property FiltersFromExpression As ReadOnlyCollection(Of TaskFilterDTO)
		Get
			Return mFiltersFromExpression.AsReadOnly()
		End Get
	End Property

	Public ReadOnly Property StandAloneFilters As ReadOnlyCollection(Of TaskFilterDTO)
		Get
			Return mStandaloneFilters.AsReadOnly()
		End Get
	End Property

	Public Sub AddStandAloneFilter(ByVal aFilter As TaskFilterDTO)
		' A filter the list already contains, by its equality, is ignored and keeps its Sequence.
		If Not mAllFilters.Contains(aFilter) Then
			' Missing sequences count as 0, so existing sequences 1, 2 and none give the new
			' filter 3, and an empty list gives 1.
			Dim maxSequence As Decimal = If(Not mAllFilters.Any(), 0, mAllFilters.Max(Function(x) If(Not x.Sequence.HasValue, 0, x.Sequence.Value)))
			aFilter.Sequence = maxSequence + 1

			' The first standalone filter is always forced to And, matching how ToString joins the
			' standalone block; later ones keep any Logic they were given.
			If String.IsNullOrEmpty(aFilter.Logic) OrElse Not mStandaloneFilters.Any() Then
				aFilter.Logic = "And"
			End If

			mAllFilters.Add(aFilter)
			mStandaloneFilters.Add(aFilter)
		End If
	End Sub

	Public Sub AddFilter(ByVal aFilter As TaskFilterDTO)
		If Not mAllFilters.Contains(aFilter) Then
			Dim maxSequence As Decimal = If(Not mAllFilters.Any(), 0, mAllFilters.Max(Function(x) If(Not x.Sequence.HasValue, 0, x.Sequence.Value)))
			aFilter.Sequence = maxSequence + 1

			If String.IsNullOrEmpty(aFilter.Logic) Then
				aFilter.Logic = "And"
			End If

			mAllFilters.Add(aFilter)
			mFiltersFromExpression.Add(aFilter)
			' Unlike AddStandAloneFilter, this also appends the filter as a key at the end of the
			' tree.
			Add(New Key(aFilter))
		End If
	End Sub

	Public Function HasEmptyFilters() As Boolean
		Return mAllFilters.Any(Function(x) String.IsNullOrEmpty(x.Value))
	End Function

	Public Function Reduce() As Expression
		' Standalone filters with values are added back through AddStandAloneFilter. They are
		' renumbered after the reduced tree's highest Sequence, and the first one is set to And.
		Dim expr As New Expression(Reduce(Me))

		For Each filter As TaskFilterDTO In StandAloneFilters
			If Not String.IsNullOrEmpty(filter.Value) Then
				expr.AddStandAloneFilter(filter)
			End If
		Next

		Return expr
	End Function

	Public Function Optimize() As Expression
		Dim expr = If(HasEmptyFilters(), Reduce(), Me)

		Dim result As Group = ConnectSimilarKeys(expr)

		If expr.StandAloneFilters.Any() Then
			' Standalone filters are grouped on their own and placed beside the tree as a second
			' item, so the returned Expression has no standalone list and treats them as ordinary
			' keys.
			Dim standaloneGroup As Group = ConnectSimilarKeys(New Group(expr.StandAloneFilters.Select(Function(f) New Key(f)).ToList()))

			If result.Any() Then
				result = New Group() From {result, standaloneGroup}
			Else
				result = standaloneGroup
			End If
		End If

		Return New Expression(result)
	End Function

	''' <summary>
	''' Walks one group level and gathers consecutive keys into a run. The run is closed before a
	''' nested group or before a key whose Logic is Or; a run of one becomes a Key and a longer run
	''' a KeySequence. Nested groups are processed recursively. Example: {1}, {2} And, {3} Or, {4}
	''' And yields KeySequence({1},{2}) and KeySequence({3},{4}).
	''' </summary>
	Private Function ConnectSimilarKeys(aGroup As Group) As Group
		Dim countedGroup As New Group()

		Dim index As Integer = 0
		Dim keys As New List(Of TaskFilterDTO)

		While index < aGroup.Count
			Dim item As IExpressionItem = aGroup(index)

			If TypeOf item Is Key Then
				keys.Add(CType(item, Key).TaskKey)
			ElseIf TypeOf item Is Group Then
				countedGroup.Add(ConnectSimilarKeys(CType(item, Group)))
			End If

			If index + 1 < aGroup.Count Then
				Dim nextItem As IExpressionItem = aGroup(index + 1)

				' AndAlso binds tighter than OrElse, so this reads: the next item is a Group, or
				' it is a Key with Or. The run is closed before a group so that output stays in
				' source order, because the group is added on its own turn.
				If TypeOf nextItem Is Group OrElse TypeOf nextItem Is Key AndAlso nextItem.Logic().ToLower() = "or" Then
					If keys.Any() Then
						If keys.Count = 1 Then
							countedGroup.Add(New Key(keys.First()))
						Else
							countedGroup.Add(New KeySequence(keys))
						End If
						keys.Clear()
					End If
				End If
			End If

			index += 1
		End While

		If keys.Any() Then
			If keys.Count = 1 Then
				countedGroup.Add(New Key(keys.First()))
			Else
				countedGroup.Add(New KeySequence(keys))
			End If
			keys.Clear()
		End If

		Return countedGroup
	End Function

	''' <summary>
	''' Drops keys with empty values and groups left empty. A group left with a single key collapses
	''' to that key. A dropped leading item leaves its operator to the item that takes its place.
	''' Returns Nothing when nothing remains.
	''' </summary>
	Private Function Reduce(aGroup As Group) As IExpressionItem
		Dim reducedGroup As New Group()
		Dim droppedLogic As String = Nothing

		For Each item As IExpressionItem In aGroup
			If TypeOf item Is Key Then
				Dim itemKey As Key = CType(item, Key)
				If Not String.IsNullOrEmpty(itemKey.TaskKey.Value) Then
					If droppedLogic IsNot Nothing Then
						itemKey.TaskKey.Logic = droppedLogic
						droppedLogic = Nothing
					End If
					reducedGroup.Add(New Key(itemKey.TaskKey))
				ElseIf Not reducedGroup.Any() AndAlso droppedLogic Is Nothing Then
					droppedLogic = itemKey.TaskKey.Logic
				End If
			ElseIf TypeOf item Is Group Then
				Dim reducedSubGroup As IExpressionItem = Reduce(CType(item, Group))
				If reducedSubGroup IsNot Nothing Then
					If droppedLogic IsNot Nothing Then
						' A kept sub-group takes the carried operator on its first key, because
						' the dropped-group branch below also reads a group's connector from its
						' first key.
						Dim firstKey As Key = If(TypeOf reducedSubGroup Is Key, CType(reducedSubGroup, Key), CType(reducedSubGroup, Group).Flat().First())
						firstKey.TaskKey.Logic = droppedLogic
					End If
					reducedGroup.Add(reducedSubGroup)
					droppedLogic = Nothing
				ElseIf Not reducedGroup.Any() AndAlso droppedLogic Is Nothing Then
					droppedLogic = CType(item, Group).Flat().Select(Function(k) k.Logic()).FirstOrDefault()
				End If
			End If
		Next

		If Not reducedGroup.Any() Then
			Return Nothing
		ElseIf reducedGroup.Count = 1 AndAlso TypeOf reducedGroup.First() Is Key Then
			Return CType(reducedGroup.First(), Key)
		Else
			Return reducedGroup
		End If
	End Function

	Public Function StringExpression() As String
		Return Me.ToString()
	End Function

	''' <summary>
	''' With no expression text, every filter becomes a tree key in list order, numbered 1, 2, 3 and
	''' defaulting to And; no filter is standalone.
	''' </summary>
	Private Sub InitLegacyFilters(ByVal aFilters As List(Of TaskFilterDTO))
		For Each filter As TaskFilterDTO In aFilters
			If String.IsNullOrEmpty(filter.Logic) Then
				filter.Logic = "And"
			End If
            filter.Sequence = aFilters.IndexOf(filter) + 1
            Add(New Key(filter))
			mFiltersFromExpression.Add(filter)
		Next
	End Sub

	Private Sub Parse(ByVal aExpression As String)
		mLastOperator = "And"
		' Spaces are removed and the text is lowered, so "{1} AND {2}" and "{1}and{2}" parse
		' alike. The reset operator gives the first key And.
		Parse(aExpression.Replace(" ", "").ToLower(), Me)

		For Each filter As TaskFilterDTO In mAllFilters
			If mFiltersFromExpression.IndexOf(filter) < 0 Then
				mStandaloneFilters.Add(filter)
			End If
		Next

		If mStandaloneFilters.Any() Then
			' Example: if the text uses {1} and {3}, unreferenced filters 2 and 4 are renumbered 4
			' and 5 in list order, after the expression's highest Sequence.
			Dim maxSequence As Decimal? = If(Not mFiltersFromExpression.Any(), 0, mFiltersFromExpression.Max(Function(x) If(Not x.Sequence.HasValue, 0, x.Sequence)))
			Dim sequence As Decimal? = maxSequence + 1

			For Each filter As TaskFilterDTO In mStandaloneFilters
				If filter Is mStandaloneFilters.First() Then
					filter.Logic = "And"
				End If
				filter.Sequence = sequence + mStandaloneFilters.IndexOf(filter)
			Next
		End If
	End Sub

	''' <summary>
	''' Scans one level from left to right. Each Get function returns the index of its token's last
	''' character, and the loop's Next moves past it; characters that match no rule are skipped.
	''' </summary>
	Private Sub Parse(ByVal aStr As String, ByVal aGroup As Group)
		For i As Integer = 0 To aStr.Length - 1
			If IsGroup(i, aStr) Then
				Dim parsedGroup As ParsedInfo = GetGroup(i, aStr)
				Dim subGroup As New Group()
				aGroup.Add(subGroup)
				Parse(parsedGroup.Value, subGroup)
				i = parsedGroup.End
			ElseIf IsKey(i, aStr) Then
				Dim parsedKey As ParsedInfo = GetKey(i, aStr)
				' Keys are matched by numeric Sequence, so {2} finds the filter whose Sequence is
				' 2, and a filter with no Sequence never matches.
				Dim foundFilter As TaskFilterDTO = mAllFilters.FirstOrDefault(Function(f) f.Sequence = CType(parsedKey.Value, Decimal))
				If foundFilter Is Nothing Then
					Throw New Exception($"Invalid filter expression! Task Key with Sequence: {parsedKey.Value} was not found.")
				End If
				foundFilter.Logic = mLastOperator
				aGroup.Add(New Key(foundFilter))
				mFiltersFromExpression.Add(foundFilter)
				i = parsedKey.End
			ElseIf IsOperator(i, aStr) Then
				Dim parsedOperator As ParsedInfo = GetOperator(i, aStr)
				mLastOperator = parsedOperator.Value
				i = parsedOperator.End
			End If
		Next
	End Sub

	Private Function IsGroup(ByVal aStartIndex As Integer, ByVal aStr As String) As Boolean
		If aStartIndex < aStr.Length Then
			Return aStr.ElementAt(aStartIndex) = "("
		End If

		Return False
	End Function

	''' <summary>
	''' Tracks nesting depth from the opening parenthesis. Example: "({1}or({2}))" starting at 0
	''' ends at index 11 and returns the inner text "{1}or({2})".
	''' </summary>
	Private Function GetGroup(ByVal aStartIndex As Integer, ByVal aStr As String) As ParsedInfo
		Dim i As Integer = aStartIndex + 1
		Dim count As Integer = 1

		While i < aStr.Length AndAlso count > 0
			If CStr(aStr(i)) = "(" Then
				count += 1
			End If

			If CStr(aStr(i)) = ")" Then
				count -= 1
			End If

			i += 1
		End While

		If count <> 0 Then
			Throw New Exception("Invalid group in logical expression: the group is not closed!")
		End If

		Dim endIndex As Integer = i - 1


		Dim groupStr As String = aStr.Substring(aStartIndex + 1, endIndex - (aStartIndex + 1))
		Return New ParsedInfo() With {.Start = aStartIndex, .[End] = endIndex, .Value = groupStr}
	End Function

	Private Function IsOperator(ByVal aStartIndex As Integer, ByVal aStr As String) As Boolean
		Return aStartIndex < aStr.Length AndAlso (aStr.ElementAt(aStartIndex) = "a" OrElse aStr.ElementAt(aStartIndex) = "o")
	End Function

	''' <summary>
	''' End points at the operator's last character: "and" spans start to start+2, "or" spans start
	''' to start+1. Only the first letter is inspected.
	''' </summary>
	Private Function GetOperator(ByVal aStartIndex As Integer, ByVal aStr As String) As ParsedInfo
		Dim result As New ParsedInfo()

		If aStr.ElementAt(aStartIndex) = "a" Then
			result.Start = aStartIndex
			result.End = aStartIndex + 2
			result.Value = "And"
		End If

		If aStr.ElementAt(aStartIndex) = "o" Then
			result.Start = aStartIndex
			result.End = aStartIndex + 1
			result.Value = "Or"
		End If

		Return result
	End Function

	Private Function IsKey(ByVal aStartIndex As Integer, ByVal aStr As String) As Boolean
		Return aStartIndex < aStr.Length AndAlso aStr.ElementAt(aStartIndex) = "{"
	End Function

	Private Function GetKey(ByVal aStartIndex As Integer, ByVal aStr As String) As ParsedInfo
		' Value is the text between the braces, and End is the index of the closing brace.
		Dim closeTagIndex As Integer = aStr.IndexOf("}", aStartIndex)
		Dim keyStr As String = aStr.Substring(aStartIndex + 1, closeTagIndex - (aStartIndex + 1))
		Return New ParsedInfo() With {.Start = aStartIndex, .[End] = closeTagIndex, .Value = keyStr}
	End Function

	''' <summary>
	''' Joins the items with each later item's Logic. Standalone filters are rendered as one group
	''' and appended as "(tree) And group", or the group alone when the tree renders empty.
	''' </summary>
	Public Overrides Function ToString() As String
		Dim res As String = String.Empty
		For Each item As IExpressionItem In Me
			If item IsNot Me.First() Then
				res += $" {item.Logic()} "
			End If
			res += item.ToString()
		Next

		If mStandaloneFilters.Any() Then
			Dim grp As String = New Group(mStandaloneFilters.Select(Function(f) New Key(f)).ToList()).ToString()

			If String.IsNullOrWhiteSpace(res) Then
				res = grp
			Else
				res = $"({res}) And {grp}"
			End If
		End If

		Return res
	End Function

	''' <summary>
	''' Holds the span of a parsed token: Start and End are inclusive indexes into the scanned
	''' string, and Value is the extracted text.
	''' </summary>
	Private Class ParsedInfo
		Public Property Start As Integer
		Public Property [End] As Integer
		Public Property Value As String
	End Class
End Class
End Namespace
