' Takes a named SQL Server application lock through Medallion's SqlDistributedLock. Acquire blocks
' until the lock is held, and disposing the returned handle releases it.
Imports System.Data.Entity
Imports Medallion.Threading.Sql

Namespace Utilities
Public Class DistributedLock

  Public Overloads Shared Function AcquireLock(ByVal aLockName As String, ByVal aDatabase As Database) As IDisposable
    Dim lTransaction As DbContextTransaction = aDatabase.CurrentTransaction
    If (lTransaction Is Nothing) Then
      Dim l As New SqlDistributedLock(aLockName, aDatabase.Connection)
      Return l.Acquire()
    Else
      ' When the context already has an open transaction, the lock is bound to that transaction
      ' instead of the bare connection.
      Dim l As New SqlDistributedLock(aLockName, lTransaction.UnderlyingTransaction)
      Return l.Acquire()
    End If
  End Function

End Class
End Namespace
