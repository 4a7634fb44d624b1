Imports System.Data.Common
Imports System.Data.SqlClient
Imports RnD.BusinessLayer.Interfaces.QueryObject

Namespace QueryObject
    Partial Public MustInherit Class QueryReaderHelper

        ''' <summary>
        ''' Runs the statement on the session's database connection (in its current transaction,
        ''' if any) and turns each row into an item with aSelector; a Nothing item drops the row.
        ''' The statement is the prepared command when one was set (SetSqlCommand), else the text
        ''' set by SetSqlCommandText, else the query with its substitutions resolved for the
        ''' context. With aInitMetadata the language columns are read first (InitMetadata);
        ''' aOnMetadataInit sees the reader before the first row. Reading stops when GoOn turns
        ''' False; CurrentRow counts the rows read.
        ''' </summary>
        Friend Function GetQueryResult(Of TOut As {ICollection(Of TOutType), New}, TOutType)(ByVal aSelector As Func(Of IDataReader, TOutType),
                                                                                     Optional aInitMetadata As Boolean = False,
                                                                                     Optional aOnMetadataInit As Action(Of IDataReader) = Nothing) As TOut Implements IQueryMethod.GetQueryResult
            Dim lResult As New TOut
            Dim lConnection As DbConnection = _session.Context.Database.Connection
            If lConnection.State <> ConnectionState.Open Then lConnection.Open()

            Dim lCommand As DbCommand = _sqlCommand
            If lCommand Is Nothing Then
                lCommand = lConnection.CreateCommand()
                lCommand.CommandType = CommandType.Text
                lCommand.CommandText = If(_commandText,
                                          If(_sqlQueryMethod IsNot Nothing, _sqlQueryMethod.GetChangedQueryAfterSubstitution(_query, _context), _query))
            Else
                If Not String.IsNullOrEmpty(_commandText) Then lCommand.CommandText = _commandText
                If lCommand.Connection Is Nothing Then lCommand.Connection = lConnection
            End If

            Dim lTransaction = _session.Context.Database.CurrentTransaction
            If lTransaction IsNot Nothing Then lCommand.Transaction = lTransaction.UnderlyingTransaction

            CurrentRow = 0
            Using lReader As DbDataReader = lCommand.ExecuteReader()
                If aInitMetadata Then InitMetadata(lReader)
                If aOnMetadataInit IsNot Nothing Then aOnMetadataInit(lReader)

                While GoOn AndAlso lReader.Read()
                    Dim lItem As TOutType = aSelector(lReader)
                    If lItem IsNot Nothing Then lResult.Add(lItem)
                    CurrentRow += 1
                End While
            End Using

            Return lResult
        End Function

    End Class
End Namespace
