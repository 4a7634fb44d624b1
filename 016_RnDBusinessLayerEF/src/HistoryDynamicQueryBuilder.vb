' Builds one query text that merges the audit history of a single record across several history
' tables. For each table name, BuildSelectClause, BuildFromClause and BuildWhereClause fill three
' reused builders, aliasing the table as ht0, ht1 and so on, and the results are joined by UNION
' ALL into a derived table U. The outer select then adds optional date ordering and paging. Key
' values are embedded as literals by FormatValue, not passed as parameters.
Imports System.Text
Imports RnD.Common.Model

Public Class HistoryDynamicQueryBuilder
    Private Const mDefaultValue As Int32 = -1
    Private Const mTableNameAbbreviation As String = "ht"

    ''' <summary>
    ''' Each branch selects the key columns first and then these columns, so all branches of the
    ''' UNION ALL line up by position.
    ''' </summary>
    Private mAuditColumns As String() = {"WHO", "WHO_DESCRIPTION", "WHAT", "WHAT_DESCRIPTION", "LOGDATE", "WHY", "TR_SEQ", "EV_SEQ", "DETAILS", "LANG_ID"}

    ''' <summary>
    ''' aPrimaryKeys must hold at least one key, because BuildWhereClause calls First() on it.
    ''' </summary>
    Public Function BuildMergedDynamicQuery(ByVal aPrimaryKeys As List(Of PrimaryKey), ByVal aHistoryTableNames As List(Of String), Optional ByVal aSkip As Int32 = mDefaultValue, Optional ByVal aTake As Int32 = mDefaultValue, Optional ByVal aOrderByDateDesc As Boolean = False) As String
        Dim lFinalQuery As New StringBuilder
        Dim lIndividualQueriesList As New List(Of String)
        Dim lSelectClause As New StringBuilder
        Dim lFromClause As New StringBuilder
        Dim lWhereClause As New StringBuilder
        Dim lPrimaryKeysNames As List(Of String) = aPrimaryKeys.Select(Function(x) x.Name).ToList()
        ' Starting at -1 makes the first pass use alias ht0.
        Dim lCounter As Int32 = -1
        Dim lIndividualQuery As String
        lFinalQuery.Append($"SELECT {GetAllColumnsWithSuffix("U", lPrimaryKeysNames)} FROM ")

        For Each historyTableName As String In aHistoryTableNames
            lCounter += 1
            BuildSelectClause(lSelectClause, lPrimaryKeysNames, lCounter)
            BuildFromClause(lFromClause, historyTableName, lCounter)
            BuildWhereClause(lWhereClause, aPrimaryKeys, lCounter)
            ' Appending changes lSelectClause in place, so all three builders are cleared below;
            ' otherwise the next branch would carry this branch's text.
            lIndividualQuery = lSelectClause.Append(lFromClause).Append(lWhereClause).ToString()
            lIndividualQueriesList.Add(lIndividualQuery)
            lSelectClause.Clear()
            lFromClause.Clear()
            lWhereClause.Clear()
        Next

        lFinalQuery.Append("(")
        lFinalQuery.Append(String.Join(" UNION ALL ", lIndividualQueriesList))
        lFinalQuery.Append(") AS U ")

        If aOrderByDateDesc Then
            lFinalQuery.Append("ORDER BY U.LOGDATE DESC ")
        End If

        If aTake <> mDefaultValue Then
            ' SKIP is written only with a take, so aSkip=20 and aTake=10 give "SKIP 20 LIMIT 10",
            ' while a skip with no take is dropped.
            lFinalQuery.Append(If(aSkip <> mDefaultValue, "SKIP " & aSkip & " ", String.Empty) & "LIMIT " & aTake)
        End If

        Return lFinalQuery.ToString()
    End Function

    Private Function GetAllColumnsWithSuffix(ByVal aSuffix As String, Optional ByVal aPrimaryKeys As List(Of String) = Nothing) As String
        Dim sectionColumns As New StringBuilder
        Dim lSectionColumsList As New List(Of String)

        If aPrimaryKeys IsNot Nothing AndAlso aPrimaryKeys.Any() Then
            lSectionColumsList.AddRange(aPrimaryKeys)
        End If

        lSectionColumsList.AddRange(mAuditColumns)
        ' The list is never empty here, since the audit columns are always added.
        Dim lFirstItem As String = lSectionColumsList.Item(0)
        sectionColumns.Append($"{aSuffix}.{lFirstItem}")

        For counter As Int32 = 1 To lSectionColumsList.Count - 1
            sectionColumns.Append($", {aSuffix}.{lSectionColumsList.Item(counter)}")
        Next

        Return sectionColumns.ToString()
    End Function

    Private Sub BuildSelectClause(ByRef aSelect As StringBuilder, ByVal aPrimaryKeys As List(Of String), ByVal aCounter As Int32)
        aSelect.Append($"(SELECT {GetAllColumnsWithSuffix(mTableNameAbbreviation & aCounter.ToString(), aPrimaryKeys)} ")
    End Sub

    Private Sub BuildFromClause(ByRef aFrom As StringBuilder, ByVal aHistoryTableName As String, ByVal aCounter As Int32)
        aFrom.Append($"FROM RnDConnection.{aHistoryTableName} AS {mTableNameAbbreviation}{aCounter} ")
    End Sub

    ''' <summary>
    ''' With one key ID=42 and counter 0, this appends "WHERE (ht0.ID = 42M ))".
    ''' </summary>
    Private Sub BuildWhereClause(ByRef aWhere As StringBuilder, ByVal aPrimaryKeys As List(Of PrimaryKey), ByVal aCounter As Int32)
        aWhere.Append("WHERE (")
        Dim key As PrimaryKey = aPrimaryKeys.First()
        aWhere.AppendFormat("{0}{1}.{2} = {3} ", mTableNameAbbreviation, aCounter, key.Name, FormatValue(key.Value))

        If aPrimaryKeys.Count > 1 Then
            For counter As Int32 = 1 To aPrimaryKeys.Count - 1
                Dim pk As PrimaryKey = aPrimaryKeys(counter)
                aWhere.AppendFormat(" AND {0}{1}.{2} = {3}", mTableNameAbbreviation, aCounter, pk.Name, FormatValue(pk.Value))
            Next
        End If

        ' The second closing parenthesis closes the "(SELECT" opened by BuildSelectClause.
        aWhere.Append("))")
    End Sub

    Private Function FormatValue(ByVal aValue As Object) As String
        Dim result As String
        Dim number As Decimal

        ' A non-text value that parses as a number becomes a decimal literal, so 42 yields 42M; anything
        ' else is quoted, with quotes doubled, so O'Brien yields 'O''Brien'.
        If TypeOf aValue IsNot String AndAlso Decimal.TryParse(If(aValue IsNot Nothing, aValue.ToString(), String.Empty), number) Then
            result = number.ToString(Globalization.CultureInfo.InvariantCulture) & "M"
        Else
            Dim primaryKeyValue As String = CType(aValue, IConvertible).ToString(Globalization.CultureInfo.InvariantCulture)
            ' A blank or whitespace-only value becomes the empty literal '', so its spaces are
            ' lost.
            result = If(String.IsNullOrEmpty(primaryKeyValue.Trim()), "''", $"'{primaryKeyValue.Replace("'", "''")}'")
        End If

        Return result
    End Function

End Class
