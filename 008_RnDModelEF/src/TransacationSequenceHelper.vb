' Reads the next value of a sequence named by a type name by running the RndprGetSeqNextValue
' stored procedure and returning its Int64 output as a Long. It can be built from an
' EntityConnection, using its store connection with no transaction, or from an Entity.Database,
' using that database's connection and whatever transaction it has open. The command is created
' once and reused, so GetNextValue only overwrites the input value before each run.
Imports System.Data.Common
Imports System.Data.Entity.Core.EntityClient

Public Class TransacationSequenceHelper
  Private ReadOnly mConnection As DbConnection = Nothing
  Private mRndGetTranSeqNextValueCommand As DbCommand = Nothing
  Private mTypeName As String = ""
  ''' <summary>
  ''' This stays Nothing under the EntityConnection constructor, so in that case the command is
  ''' never given a transaction.
  ''' </summary>
  Private mDatabase As Entity.Database

  Public Sub New(ByVal aConnection As EntityConnection)
    If aConnection Is Nothing Then
      Throw New ArgumentNullException
    End If

    If aConnection.StoreConnection Is Nothing Then
      Throw New ArgumentException("The underlying DbConnection is not initialized.")
    End If

    mConnection = aConnection.StoreConnection
  End Sub

  Public Sub New(ByVal aDatabase As Entity.Database)
    If aDatabase Is Nothing Then
      Throw New ArgumentNullException
    End If

    mConnection = aDatabase.Connection
    mDatabase = aDatabase
  End Sub

  Public Function GetNextValue(ByVal aTypeName As String) As Long
    mTypeName = aTypeName

    ' The input is set before execution on every call, so the type name stored when the command
    ' was built never matters.
    RndGetTranSeqNextValueCommand.Parameters.Item("asSequenceFor").Value = mTypeName
    RndGetTranSeqNextValueCommand.ExecuteNonQuery()

    Return CLng(RndGetTranSeqNextValueCommand.Parameters.Item("anSeq").Value)
  End Function

  Private ReadOnly Property RndGetTranSeqNextValueCommand As DbCommand
    Get

      If mRndGetTranSeqNextValueCommand IsNot Nothing Then

        ' A transaction attached earlier is kept even if the Database has since begun another.
        ' Only a command with no transaction picks up the current one.
        If mRndGetTranSeqNextValueCommand.Transaction Is Nothing Then
          mRndGetTranSeqNextValueCommand.Transaction = If(mDatabase IsNot Nothing AndAlso mDatabase.CurrentTransaction IsNot Nothing, mDatabase.CurrentTransaction.UnderlyingTransaction, Nothing)
        End If

        Return mRndGetTranSeqNextValueCommand
      End If

      mRndGetTranSeqNextValueCommand = mConnection.CreateCommand
      'Transaction should be OK or else the call to datareader - why!
      'https://msdn.microsoft.com/en-us/library/system.data.common.dbcommand.transaction(v=vs.110).aspx

      mRndGetTranSeqNextValueCommand.Transaction = If(mDatabase IsNot Nothing AndAlso mDatabase.CurrentTransaction IsNot Nothing, mDatabase.CurrentTransaction.UnderlyingTransaction, Nothing)

      With mRndGetTranSeqNextValueCommand
        .CommandType = CommandType.StoredProcedure
        .CommandText = "[RndSuite].[RndprGetSeqNextValue]"

        Dim typeNameParameter = .CreateParameter
        With typeNameParameter
          .ParameterName = "asSequenceFor"
          .DbType = DbType.String
          .Value = mTypeName
          .Direction = ParameterDirection.Input
        End With
        .Parameters.Add(typeNameParameter)

        Dim seqParameter = .CreateParameter
        With seqParameter
          .ParameterName = "anSeq"
          .DbType = DbType.Int64
          .Direction = ParameterDirection.Output
        End With
        .Parameters.Add(seqParameter)

      End With

      Return mRndGetTranSeqNextValueCommand

    End Get
  End Property
End Class
