Imports System.Data.Common
Imports System.Data.Entity.Core.EntityClient
Imports System.Data.Entity.Infrastructure
Imports LorriVio.Logger

Namespace SubstitutionEvaluators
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
                                                               ByVal lNestedValues As List(Of SubstitutionExpression)) As Object

            Dim lSql As String = ReplaceExpressions(aTemplate, lNestedValues)
            lSql = lSql.Replace(Consts.Syntax.SqlOpenTag, "")

            If lSql.Length <= 0 OrElse aTemplate.Length <= 0 Then
                Return Nothing
            End If

            Dim lQuery = lSql

            ' Execute query
            Dim lStoreConnection As EntityConnection = DirectCast(CType(aContext.DatabaseContext, IObjectContextAdapter).ObjectContext.Connection, EntityConnection)
            Dim lStringList As New List(Of String)
            Using lCmd As DbCommand = lStoreConnection.StoreConnection.CreateCommand()
                lCmd.CommandType = System.Data.CommandType.Text
                lCmd.Connection = lStoreConnection.StoreConnection

                Try
                    lCmd.Transaction = lStoreConnection.CurrentTransaction
                    lCmd.CommandText = lQuery

                    ' Read the results, adding strings to the list
                    Using lReader As DbDataReader = lCmd.ExecuteReader()

                        Do While lReader.Read()
                            lStringList.Add(lReader.GetValue(0).ToString())
                        Loop

                        If lReader.FieldCount > 1 Then
                            Log.Error("More than one column was selected, the first column was used for substitution.")
                        End If
                    End Using

                    If lStringList.Count > 1 Then
                        Log.Error("More than one row was selected, the first row was used for substitution.")
                    End If
                    Return lStringList.First()
                Catch ex As Exception
                    Log.Error(ex.Message)
                End Try
            End Using

            Return Nothing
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
