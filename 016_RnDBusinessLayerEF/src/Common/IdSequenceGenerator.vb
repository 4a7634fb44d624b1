Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports System.Transactions
Imports System.Data.Entity.Core.Objects
Imports RnD.BusinessLayer.EF.Session

Namespace Common
    Public Class IdSequenceGenerator
        Inherits BusinessObject

        ''' <summary>
        ''' A single output parameter is reused by every call; its value is read after the procedure
        ''' returns.
        ''' </summary>
        Private ReadOnly mOp As ObjectParameter

        Public Sub New(aSession As ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
            mOp = New ObjectParameter("anSeq", GetType(Decimal))
        End Sub

        Friend Function GetSequence(aSequence As String) As Decimal
            ' The ambient transaction is suppressed and a separate context is opened, so fetching
            ' the next value runs outside any transaction the session has open.
            Using lScope As TransactionScope = TransactionUtils.CreateTransactionScope(TransactionScopeOption.Suppress)
                Using lContext As New RnDConnection(Session.ConnectionName, NullableBool.True, Nothing, Nothing)
                    lContext.RndprGetSeqNextValue(aSequence, mOp)
                End Using
            End Using
            Return Decimal.Parse(mOp.Value.ToString)
        End Function

        ''' <summary>
        ''' An entity's sequence is keyed by its class name, as the scheduler group's is.
        ''' </summary>
        Friend Function GetSequence(Of TEntity)() As Decimal
            Return GetSequence(GetType(TEntity).Name)
        End Function

        ''' <summary>
        ''' Reserves aNumberOfSequences consecutive values of an entity's sequence in one call and
        ''' returns the first, outside any transaction of the session like GetSequence.
        ''' </summary>
        Friend Function GetSequenceRange(Of TEntity)(aNumberOfSequences As Decimal) As Decimal
            Using lScope As TransactionScope = TransactionUtils.CreateTransactionScope(TransactionScopeOption.Suppress)
                Using lContext As New RnDConnection(Session.ConnectionName, NullableBool.True, Nothing, Nothing)
                    lContext.RndprGetSeqNextValueRange(GetType(TEntity).Name, aNumberOfSequences, mOp)
                End Using
            End Using
            Return Decimal.Parse(mOp.Value.ToString)
        End Function

        ''' <summary>
        ''' aNumberOfSequences consecutive values of an entity's sequence, reserved in one call (GetSequenceRange).
        ''' </summary>
        Friend Function GetSequenceList(Of TEntity)(aNumberOfSequences As Integer) As List(Of Decimal)
            If aNumberOfSequences <= 0 Then Return New List(Of Decimal)
            Dim lFirst As Decimal = GetSequenceRange(Of TEntity)(aNumberOfSequences)
            Return Enumerable.Range(0, aNumberOfSequences).Select(Function(aOffset) lFirst + aOffset).ToList()
        End Function

    End Class
End Namespace
