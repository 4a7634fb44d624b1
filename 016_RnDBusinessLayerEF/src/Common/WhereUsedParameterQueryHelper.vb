' Turns where-used task filters on PPSG rows and cells into one Entity SQL EXISTS condition and
' appends it to the caller's WHERE text. CreateWhereUsedParameterFilters takes the matching
' filters out of the caller's list and picks the SP or RQ row and cell entity names from the first
' of them. CreatePpsgRowFilter and CreatePpsgCellFilter then each consume their own filters from a
' shared working list. Their fragments are spliced into a template at a placeholder token, with
' the cell part nested as an EXISTS over the row alias. The row and cell names are kept in fields,
' so they must be set before either builder runs.
Imports System.Text
Imports RnD.Model.EF
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace Common
	Public Class WhereUsedParameterQueryHelper
		''' <summary>
		''' These hold the row and cell entity names chosen by SetRowAndCellType for the current
		''' call, and both builders compare filter column types against them.
		''' </summary>
		Private mPpsgRow As String
		Private mPpsgCell As String
		Private ReadOnly mPpsgRowAlias As String = "ComputedPpsgRow"
		Private ReadOnly mPpsgCellAlias As String = "ComputedPpsgCell"
		''' <summary>
		''' This token marks where the next fragment is inserted into a clause under construction,
		''' and it is replaced with an empty string once building ends.
		''' </summary>
		Private ReadOnly mInjectPlaceholder As String = "_placeholder_"
		''' <summary>
		''' Only filters whose ColumnType is one of these type names are handled here.
		''' </summary>
		Public ReadOnly WhereUsedColumnTypes As New List(Of String)({
																																			GetType(RndvSpIiPpsgRow).Name,  'IPPSGRowSP
																																			GetType(RndvRqIiPpsgRow).Name,  'IPPSGRowRQ
																																			GetType(RndvSpIiPpsgCell).Name, 'IPPSGCellSP
																																			GetType(RndvRqIiPpsgCell).Name}) 'IPPSGCellRQ

		''' <summary>
		''' Filters with an empty Value are ignored. The matching filters are removed from aFilters
		''' even when they contribute no condition, so the caller does not process them again.
		''' </summary>
		Public Sub CreateWhereUsedParameterFilters(ByRef aFilters As List(Of TaskFilterDTO), aWhere As StringBuilder, aQueryHelper As QueryHelper,
																							 Optional aIsPartialExpression As Boolean = False)
			Dim lWhereUsedFilters = aFilters.Where(Function(x) (Not String.IsNullOrEmpty(x.Value) AndAlso WhereUsedColumnTypes.Contains(x.ColumnType))).ToList()

			If Not lWhereUsedFilters.Any() Then
				Exit Sub
			End If

			For Each lKey In lWhereUsedFilters
				aFilters.Remove(lKey)
			Next

			' The SP or RQ family comes from the first filter only. Filters of the other family
			' are still removed from aFilters, but neither builder consumes them.
			SetRowAndCellType(lWhereUsedFilters.First().ColumnType)

			Dim lIsWhereUsedRowClause = $"EXISTS (SELECT VALUE {mPpsgRowAlias} FROM EntityObject.{mPpsgRow} as {mPpsgRowAlias} {mInjectPlaceholder})"

			Dim lPpsgRowFilter = CreatePpsgRowFilter(lWhereUsedFilters, aQueryHelper)
			Dim lPpsgCellFilter = CreatePpsgCellFilter(lWhereUsedFilters, aQueryHelper)

			' A cell fragment starts with EXISTS, so it needs its own WHERE here. A row fragment
			' already carries WHERE, so the cell part is joined to it with AND.
			If String.IsNullOrEmpty(lPpsgRowFilter) AndAlso Not String.IsNullOrEmpty(lPpsgCellFilter) Then
				lIsWhereUsedRowClause = Replace(lIsWhereUsedRowClause, mInjectPlaceholder, $"WHERE {lPpsgCellFilter}")
			ElseIf String.IsNullOrEmpty(lPpsgCellFilter) Then
				lIsWhereUsedRowClause = Replace(lIsWhereUsedRowClause, mInjectPlaceholder, lPpsgRowFilter)
			Else
				lIsWhereUsedRowClause = Replace(lIsWhereUsedRowClause, mInjectPlaceholder, $" {lPpsgRowFilter} AND {lPpsgCellFilter}")
			End If

			' If both fragments are empty, the clause keeps no condition and only tests that a row
			' exists.
			lIsWhereUsedRowClause = Replace(lIsWhereUsedRowClause, mInjectPlaceholder, "")

			' aIsPartialExpression skips the leading WHERE so the caller can embed the condition
			' inside a larger expression.
			If aWhere.Length = 0 Then
        If aIsPartialExpression Then
          aWhere.AppendFormat("{0} ", lIsWhereUsedRowClause)
        Else
          aWhere.AppendFormat(" WHERE {0} ", lIsWhereUsedRowClause)
        End If
      Else
				aWhere.AppendFormat(" AND {0} ", lIsWhereUsedRowClause)
			End If
		End Sub

		''' <summary>
		''' Every cell condition is gathered into one EXISTS that is correlated through the row
		''' alias. It returns an empty string when there are no cell filters of the chosen type.
		''' </summary>
		Private Function CreatePpsgCellFilter(lWhereUsedTaskKeys As List(Of TaskFilterDTO), aQueryHelper As QueryHelper) As String
			Dim lWhereClause = ""

			While lWhereUsedTaskKeys.Any(Function(x) x.ColumnType = mPpsgCell)
				Dim lTaskKey = GetFirstOrDefaultTaskKey(lWhereUsedTaskKeys, mPpsgCell)
				If lTaskKey Is Nothing Then Exit While

				Dim lPropertyName = GetLocalizedPropertyName(lTaskKey.ColumnType, lTaskKey.ColumnID)
				If String.IsNullOrEmpty(lPropertyName) Then
					lPropertyName = Utils.GetLocalizedPropertyName(lTaskKey.ColumnType, lTaskKey.ColumnID)
				End If

				Dim lCurrentWhereClause As New StringBuilder
				Dim lPpsgCellWhereClause As StringBuilder

				' A numeric VALUE filter is tested against both the double column and the computed
				' string column. A non-numeric value is tested against the string column only.
				If lTaskKey.ColumnID = Utils.GetPropertyName(Of IPPSGCellEntity, Double?)(Function(x) x.VALUE) Then
					If IsNumeric(lTaskKey.Value) Then
						Dim lValue As Utilities.Value = New Utilities.Value With {.DoubleValue = Double.Parse(lTaskKey.Value)}
						Dim lValueStr As Utilities.Value = New Utilities.Value With {.StringValue = lTaskKey.Value, .IsEnum = True}
						Dim lFilterOperator = aQueryHelper.GetOperator(lTaskKey.ColumnType, lValue, lTaskKey.Operator)
            lCurrentWhereClause.AppendWhereClause(mPpsgCellAlias, Utils.GetPropertyName(Of IPPSGCellEntity, Double?)(Function(x) x.VALUE), lFilterOperator, aQueryHelper.CreateObjectParameter(lValue), True)
            lCurrentWhereClause.AppendWhereClause(mPpsgCellAlias, Utils.GetPropertyName(Of RndvSpIiPpsgCell, String)(Function(x) x.VALUE_S_COMPUTED), lFilterOperator, aQueryHelper.CreateObjectParameter(lValueStr))
            ' The two appended conditions are turned from an AND into an OR and wrapped in
            ' parentheses, giving "WHERE (a OR b)". Every "AND" substring in the text is replaced
            ' this way.
            lPpsgCellWhereClause = New StringBuilder($"{lCurrentWhereClause.ToString().Replace("AND", "OR").Replace("WHERE", "WHERE (")})")
					Else
						Dim lValueStr As Utilities.Value = New Utilities.Value With {.StringValue = lTaskKey.Value, .IsEnum = True}
						Dim lFilterOperator = aQueryHelper.GetOperator(lTaskKey.ColumnType, lValueStr, lTaskKey.Operator)
            lPpsgCellWhereClause = lCurrentWhereClause.AppendWhereClause(mPpsgCellAlias, Utils.GetPropertyName(Of RndvSpIiPpsgCell, String)(Function(x) x.VALUE_S_COMPUTED), lFilterOperator, aQueryHelper.CreateObjectParameter(lValueStr))
          End If

				Else
					Dim lValue = aQueryHelper.GetTypeSafeValue(lTaskKey.ColumnType, lTaskKey.ColumnID, lTaskKey.Value)
					Dim lFilterOperator = aQueryHelper.GetOperator(lTaskKey.ColumnType, lValue, lTaskKey.Operator)
					Dim lIsValueNumeric = lValue.DecimalValue IsNot Nothing OrElse lValue.DoubleValue IsNot Nothing
          lPpsgCellWhereClause = lCurrentWhereClause.AppendWhereClause(mPpsgCellAlias, lPropertyName, lFilterOperator, aQueryHelper.CreateObjectParameter(lValue), lIsValueNumeric)
        End If

				If String.IsNullOrEmpty(lWhereClause) Then
          lWhereClause = $"EXISTS (SELECT VALUE {mPpsgCellAlias} FROM {mPpsgRowAlias}.{mPpsgCell} as {mPpsgCellAlias} {lPpsgCellWhereClause.ToString()} {mInjectPlaceholder})"
        Else
					' Later conditions lose their WHERE and are ANDed in just before the
					' placeholder. This keeps every cell condition inside the same EXISTS.
					lWhereClause = Replace(lWhereClause, mInjectPlaceholder, $" AND {Replace(lPpsgCellWhereClause.ToString(), "WHERE", "")} {mInjectPlaceholder}")
				End If
			End While

			lWhereClause = Replace(lWhereClause, mInjectPlaceholder, "")

			Return lWhereClause
		End Function

		''' <summary>
		''' Only SHORT_DESC and DESCRIPTION filters produce conditions. Other row filters are
		''' already removed from the list by GetFirstOrDefaultTaskKey, so skipping them still lets
		''' the loop end.
		''' </summary>
		Private Function CreatePpsgRowFilter(lWhereUsedTaskKeys As List(Of TaskFilterDTO), aQueryHelper As QueryHelper) As String
			Dim lWhereClause = ""
			While lWhereUsedTaskKeys.Any(Function(x) x.ColumnType = mPpsgRow)
				Dim lTaskKey = GetFirstOrDefaultTaskKey(lWhereUsedTaskKeys, mPpsgRow)
				If lTaskKey Is Nothing Then Exit While

				Dim lValue = aQueryHelper.GetTypeSafeValue(lTaskKey.ColumnType, lTaskKey.ColumnID, lTaskKey.Value)
				Dim lFilterOperator = aQueryHelper.GetOperator(lTaskKey.ColumnType, lValue, lTaskKey.Operator)
				Dim lIsValueNumeric = lValue.DecimalValue IsNot Nothing OrElse lValue.DoubleValue IsNot Nothing
        Dim lPropertyName = GetLocalizedPropertyName(lTaskKey.ColumnType, lTaskKey.ColumnID)
        If String.IsNullOrEmpty(lPropertyName) Then
          ' Enum values are matched on the column ID with an "_str" suffix when no computed name
          ' applies.
          lPropertyName = If(lValue.IsEnum, $"{lTaskKey.ColumnID}_str", Utils.GetLocalizedPropertyName(lTaskKey.ColumnType, lTaskKey.ColumnID))
        End If
        Dim lCurrentWhereClause As New StringBuilder
        If lTaskKey.ColumnID <> Utils.GetPropertyName(Of RndvSpIiPpsgRow, String)(Function(x) x.SHORT_DESC) AndAlso
          lTaskKey.ColumnID <> Utils.GetPropertyName(Of RndvSpIiPpsgRow, String)(Function(x) x.DESCRIPTION) Then
          Continue While
        End If

        lCurrentWhereClause = lCurrentWhereClause.AppendWhereClause(mPpsgRowAlias, lPropertyName, lFilterOperator, aQueryHelper.CreateObjectParameter(lValue), lIsValueNumeric)

        If String.IsNullOrEmpty(lWhereClause) Then
          lWhereClause = lCurrentWhereClause.ToString()
        Else
          ' Each later fragment's WHERE becomes AND, chaining every condition into one row filter.
          lWhereClause &= lCurrentWhereClause.ToString().Replace("WHERE", " AND ")
        End If
      End While

			Return lWhereClause
		End Function

		''' <summary>
		''' Returns the "_COMPUTED" column name for the three description columns, for example
		''' SHORT_DESC becomes SHORT_DESC_COMPUTED. Any other input returns Nothing, which sends
		''' callers to the Utils lookup.
		''' </summary>
		Private Function GetLocalizedPropertyName(aType As String, aProperty As String) As String
			If (aProperty = "SHORT_DESC" OrElse aProperty = "DESCRIPTION" OrElse aProperty = "LY_DSP_TITLE") Then
				If (WhereUsedColumnTypes.Contains(aType)) Then
					Return aProperty & "_COMPUTED"
				End If
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Removing the returned key is what lets the builders' While loops end.
		''' </summary>
		Private Function GetFirstOrDefaultTaskKey(aTaskKeys As List(Of TaskFilterDTO), aColumnType As String) As TaskFilterDTO
			Dim lTaskKey = aTaskKeys.FirstOrDefault(Function(x) x.ColumnType = aColumnType)

			If (lTaskKey IsNot Nothing) Then
				aTaskKeys.Remove(lTaskKey)
			End If

			Return lTaskKey
		End Function

		Private Sub SetRowAndCellType(aColumnType As String)
			' The choice is made by substring match. A column type of "RndvRqIiPpsgCell" contains
			' "Rq", so both names come from the RQ family; any column type without "Rq" selects
			' the SP family.
			mPpsgRow = If(aColumnType.Contains("Rq"), GetType(RndvRqIiPpsgRow).Name, GetType(RndvSpIiPpsgRow).Name)
			mPpsgCell = If(aColumnType.Contains("Rq"), GetType(RndvRqIiPpsgCell).Name, GetType(RndvSpIiPpsgCell).Name)
		End Sub
	End Class
End Namespace
