' Wraps an Entity Framework DbContextTransaction behind IRDNLTransaction and passes Commit,
' Rollback and Dispose straight through to it, with no state or checks of its own.
Imports RnD.BusinessLayer.Interfaces.Factory
Imports System.Data.Entity
Namespace Factory
Public Class LORRIVIOTransaction
    Implements IRDNLTransaction

    Private dbContextTransaction As DbContextTransaction

    ''' <summary>
    ''' A Nothing argument is stored as is and fails only on the first forwarded call.
    ''' </summary>
    Public Sub New(dbContextTransaction As DbContextTransaction)
        Me.dbContextTransaction = dbContextTransaction
    End Sub

    Public Sub Commit() Implements IRDNLTransaction.Commit
        dbContextTransaction.Commit()
    End Sub

    Public Sub Rollback() Implements IRDNLTransaction.Rollback
        dbContextTransaction.Rollback()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dbContextTransaction.Dispose()
    End Sub
End Class
End Namespace
