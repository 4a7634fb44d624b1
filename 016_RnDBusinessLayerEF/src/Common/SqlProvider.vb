' Runs a raw SQL command on the store connection beneath the session's Entity Framework context
' and returns the single value of its first row. Execute throws a BusinessException when there is
' no value, whereas ExecuteOrDefault returns Nothing. Both share ExecuteSql, which opens the
' connection only if needed and leaves it in the state it found it.
Imports System.Data.Common
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.Common.Exceptions
Imports RnD.Common.MetaData
Imports RnD.Model
Imports RnD.Model.EF
Imports System.Data.Entity.Core.EntityClient
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Infrastructure

Namespace Common
    Public Class SqlProvider
        Inherits BusinessObject
        Implements IDbQueryProvider

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function Execute(aQuery As String) As Object Implements IDbQueryProvider.Execute
            Dim lContext As ObjectContext = DirectCast(Session.Context, IObjectContextAdapter).ObjectContext
            Return ExecuteSql(lContext, aQuery, True)
        End Function

        Public Function ExecuteOrDefault(aQuery As String) As Object Implements IDbQueryProvider.ExecuteOrDefault
            Dim lContext As ObjectContext = DirectCast(Session.Context, IObjectContextAdapter).ObjectContext
            Return ExecuteSql(lContext, aQuery, False)
        End Function

        ''' <summary>
        ''' The query must return exactly one column. c supplies the connection, and sql is sent
        ''' unchanged as the command text.
        ''' </summary>
        Private Function ExecuteSql(c As ObjectContext, sql As String, throwOnNothing As Boolean) As Object
            Dim lResult As Object
            ' The command goes straight to the provider connection, bypassing the entity layer.
            Dim lConn As DbConnection = CType(c.Connection, EntityConnection).StoreConnection
            Dim initialState As ConnectionState = lConn.State
            Try
                If initialState <> ConnectionState.Open Then lConn.Open() ' open connection if not already open
                Using lCmd As DbCommand = lConn.CreateCommand()
                    lCmd.CommandText = sql
                    lResult = Nothing
                    Using lReader As DbDataReader = lCmd.ExecuteReader
                        If lReader.Read Then
                            ' The column count is checked only when a row exists. A two-column
                            ' query that returns one row raises NrFieldsQuery, but the same query
                            ' with no rows takes the no-result path.
                            If lReader.FieldCount <> 1 Then
                                Throw New BusinessException(GetTranslatedException("NrFieldsQuery"))
                            Else
                                lResult = lReader.GetValue(0)
                                ' A second row is only logged, and the first row's value is kept.
                                If lReader.Read Then
                                    LogManager.GetLogger(Me.GetType).Warn("Query returned multiple rows. Query: " & sql)
                                End If
                            End If
                        End If
                        ' GetValue returns a database NULL as DBNull.Value, not Nothing, so it is
                        ' returned as a result rather than treated as missing.
                        If lResult Is Nothing Then
                            If throwOnNothing Then
                                Throw New BusinessException(GetTranslatedException("ResultQuery") & sql)
                            Else
                                Return Nothing
                            End If
                        Else
                            Return lResult
                        End If
                    End Using
                End Using
            Finally
                ' Only a connection opened here is closed. A connection the context had already
                ' opened stays open for its later work.
                If initialState <> ConnectionState.Open Then lConn.Close() ' close connection if it was not open before
            End Try
        End Function

    End Class


End Namespace
