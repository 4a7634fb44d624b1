Imports System.Data.Common
Imports System.Data.Entity.Core.EntityClient
Imports System.Data.Entity.Infrastructure
Imports LorriVio.Logger

Namespace SubstitutionEvaluators
    ''' <summary>
    ''' Runs the SQL template on the store connection beneath the Entity Framework context and
    ''' returns the first column of the first row as a string, or Nothing.
    ''' </summary>
    Friend Class SQLSubstitutionEvaluator : Inherits EvaluatorBase
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(SQLSubstitutionEvaluator))

        Public Sub New()
            MyBase.New(SubstitutionType.SQL)
        End Sub

        Public Overrides Function Match(ByVal aExpression As String) As Boolean
            Return aExpression = "SQL"
        End Function

        Protected Overrides Function EvaluateCurrentExpression(ByVal aTemplate As String,
                                                               ByVal aContext As SubstitutionEvaluationContext,
                                                               ByVal aNestedValues As List(Of SubstitutionExpression)) As Object

            Dim lParameters As New List(Of Object)
            ' Nested values are moved into lParameters while the SQL is built. The SQL open tag is
            ' stripped afterwards, so it never reaches the database.
            Dim lSql As String = GetParameterizedSql(aTemplate, aNestedValues, lParameters)
            lSql = lSql.Replace(Consts.Syntax.SqlOpenTag, "")

            ' An empty template, or one that yields no SQL, returns Nothing without opening a
            ' command.
            If lSql.Length <= 0 OrElse aTemplate.Length <= 0 Then
                Return Nothing
            End If

            Dim lQuery = lSql

            ' Execute query
            Dim lEntityConnection As EntityConnection = DirectCast(CType(aContext.DatabaseContext, IObjectContextAdapter).ObjectContext.Connection, EntityConnection)
            Dim lStringList As New List(Of String)
            Using lCmd As DbCommand = lEntityConnection.StoreConnection.CreateCommand()
                lCmd.CommandType = System.Data.CommandType.Text
                lCmd.Connection = lEntityConnection.StoreConnection

                Try
                    lCmd.Transaction = lEntityConnection.CurrentTransaction
                    lCmd.CommandText = lQuery
                    ' Parameter names @p0, @p1 and so on follow the order in which
                    ' GetParameterizedSql wrote the placeholders. A Nothing value is sent as
                    ' DBNull.
                    For lIndex As Integer = 0 To lParameters.Count - 1
                        Dim lParameter As DbParameter = lCmd.CreateParameter()
                        lParameter.ParameterName = "@p" & lIndex
                        lParameter.Value = If(lParameters(lIndex), DBNull.Value)
                        lCmd.Parameters.Add(lParameter)
                    Next

                    ' Read the results, adding strings to the list
                    Using lReader As DbDataReader = lCmd.ExecuteReader()

                        Do While lReader.Read()
                            ' Every row is read and only column 0 is kept. A database NULL becomes
                            ' an empty string through DBNull.ToString.
                            lStringList.Add(lReader.GetValue(0).ToString())
                        Loop

                        If lReader.FieldCount > 1 Then
                            Log.Error("More than one column was selected, the first column was used for substitution.")
                        End If
                    End Using

                    ' Extra rows and columns are only logged, never rejected.
                    If lStringList.Count > 1 Then
                        Log.Error("More than one row was selected, the first row was used for substitution.")
                    End If
                    ' A query that returns no rows makes First throw. The catch below logs that,
                    ' and the function then returns Nothing.
                    Return lStringList.First()
                Catch ex As Exception
                    ' Every exception, database errors included, is logged and swallowed, so
                    ' callers only ever see Nothing.
                    Log.Error(ex.Message)
                End Try
            End Using

            Return Nothing
        End Function

        ''' <summary>
        ''' The given SQL with each quoted literal that holds nested values as a parameter (@p0, @p1,
        ''' ...) holding its text, as 016's SqlQueryMethods does. A value outside quotes is written
        ''' into the SQL as before (a number, a list or a name), and literals without values stay.
        ''' </summary>
        Private Shared Function GetParameterizedSql(ByVal aTemplate As String, ByVal aNestedValues As List(Of SubstitutionExpression), ByVal aParameters As List(Of Object)) As String
            Dim lSql As New Text.StringBuilder()
            Dim lLiteral As Text.StringBuilder = Nothing
            Dim lLiteralStart As Integer = -1
            Dim lLiteralHasValue As Boolean = False
            Dim lIndex As Integer = 0

            Do While lIndex < aTemplate.Length
                Dim lPosition = lIndex
                ' Before each character, the text is checked for a nested expression starting at
                ' that index. If one is found, its whole span through EndPosition is skipped and
                ' replaced by its value.
                Dim lNested = aNestedValues.FirstOrDefault(Function(x) x.StartPosition = lPosition)
                If lNested IsNot Nothing Then
                    ' DateTimeOffset values use the invariant culture, so the text does not depend
                    ' on the server's regional settings.
                    Dim lValue As String = If(TypeOf lNested.Value Is DateTimeOffset, DirectCast(lNested.Value, DateTimeOffset).ToString(Globalization.CultureInfo.InvariantCulture), CStr(lNested.Value))
                    If lLiteral Is Nothing Then
                        lSql.Append(lValue)
                    Else
                        lLiteral.Append(lValue)
                    End If
                    ' Only a value inside quotes marks the literal. A value outside quotes is
                    ' written straight into the SQL, so "id = {b}" with 7 becomes "id = 7".
                    lLiteralHasValue = lLiteral IsNot Nothing
                    lIndex = lNested.EndPosition + 1
                    Continue Do
                End If

                Dim lChar As Char = aTemplate(lIndex)
                If lLiteral Is Nothing Then
                    If lChar = "'"c Then
                        lLiteral = New Text.StringBuilder()
                        lLiteralStart = lIndex
                    Else
                        lSql.Append(lChar)
                    End If
                ElseIf lChar = "'"c AndAlso lIndex + 1 < aTemplate.Length AndAlso aTemplate(lIndex + 1) = "'"c Then
                    lLiteral.Append(lChar)
                    lIndex += 1
                ElseIf lChar = "'"c Then
                    ' For example, 'A{v}B' with v = 1 becomes @p0, and the parameter holds A1B. A
                    ' literal without values, such as 'abc', is copied from its opening quote
                    ' through its closing quote, doubled quotes included.
                    If lLiteralHasValue Then
                        lSql.Append("@p" & aParameters.Count)
                        aParameters.Add(lLiteral.ToString())
                    Else
                        lSql.Append(aTemplate, lLiteralStart, lIndex - lLiteralStart + 1)
                    End If
                    lLiteral = Nothing
                    lLiteralHasValue = False
                Else
                    lLiteral.Append(lChar)
                End If
                lIndex += 1
            Loop

            If lLiteral IsNot Nothing Then
                ' An unclosed quote: the rest is written as it stands, to fail in the database.
                lSql.Append(aTemplate, lLiteralStart, aTemplate.Length - lLiteralStart)
            End If

            Return lSql.ToString()
        End Function

        Private Function FilterSql(ByVal aInsecureQuery As String) As String
            Dim lSql As String = ""

            Dim lForbiddenKeywords As New List(Of String)({"CREATE", "DROP", "TRUNCATE",
                                          "INSERT", "UPDATE", "DELETE"})

            For Each lSqlStatement In aInsecureQuery.Split(";"c)
                Dim lStmt = lSqlStatement.Trim()
                Dim lFirstWord = lStmt.Substring(0, lStmt.IndexOf(" "))
                If lForbiddenKeywords.Contains(lFirstWord) Then Continue For

                lStmt = lStmt.Trim() + ";"
                lSql = String.Format("{0} {1}", lSql, lStmt)
            Next

            Return lSql
        End Function

    End Class
End Namespace
