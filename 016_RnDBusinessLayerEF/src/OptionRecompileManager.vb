' While a manager object is alive, it appends " OPTION(RECOMPILE)" to reader queries sent through
' the RnDConnection that created it. The manager's constructor stores that context's ConnectionID
' in a new interceptor and registers the interceptor with DbInterception. Dispose unregisters it,
' so the manager is meant to wrap the queries in a Using block. Only ReaderExecuting changes
' anything.
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure.Interception
Imports RnD.Model.EF

Public Class OptionRecompileManager : Implements IDisposable

    Private mRecompileDbCommandInterceptor As RecompileDbCommandInterceptor = Nothing

    Public Sub New(Context As RnDConnection)
        If mRecompileDbCommandInterceptor Is Nothing
            mRecompileDbCommandInterceptor = New RecompileDbCommandInterceptor(Context)
            ' DbInterception is process-wide, so this interceptor sees commands from every
            ' context. Only the ConnectionID comparison limits its effect to one connection.
            DbInterception.Add(mRecompileDbCommandInterceptor)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Until Dispose runs, the interceptor stays registered and keeps altering reader queries
        ' for the remembered ID.
        DbInterception.Remove(mRecompileDbCommandInterceptor)
    End Sub

End Class

Public Class RecompileDbCommandInterceptor
    Implements IDbCommandInterceptor

    Private ReadOnly mRememberedConnection As Integer
    Private Const OPTION_RECOMPILE As String = " OPTION(RECOMPILE)"

    Public Sub New(Context As RnDConnection)
        ' Only the ID value is kept, not the context, so later matching is purely by number.
        mRememberedConnection = Context.ConnectionID
    End Sub

    Public Sub ReaderExecuting(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of DbDataReader)) Implements IDbCommandInterceptor.ReaderExecuting
        AppendRecompileIfNeeded(command, interceptionContext.DbContexts)
    End Sub

    Private Sub AppendRecompileIfNeeded(command As DbCommand, contexts As IEnumerable(Of DbContext))
        Dim connId As Integer = GetConnectionId(contexts)

        ' The EndsWith check stops the hint from being appended twice if the same command text
        ' passes through again.
        If mRememberedConnection = connId AndAlso Not command.CommandText.EndsWith(OPTION_RECOMPILE, StringComparison.Ordinal) Then
            AppendOptionRecompileToTheQuery(command)
        End If
    End Sub

    Private Shared Sub AppendOptionRecompileToTheQuery(command As DbCommand)
        command.CommandText &= OPTION_RECOMPILE
    End Sub

    ''' <summary>
    ''' Non-query and scalar commands, and all the Executed hooks, pass through unchanged.
    ''' </summary>
    Public Sub NonQueryExecuting(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of Integer)) Implements IDbCommandInterceptor.NonQueryExecuting
    End Sub

    Public Sub NonQueryExecuted(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of Integer)) Implements IDbCommandInterceptor.NonQueryExecuted
    End Sub

    Public Sub ReaderExecuted(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of DbDataReader)) Implements IDbCommandInterceptor.ReaderExecuted
    End Sub

    Public Sub ScalarExecuting(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of Object)) Implements IDbCommandInterceptor.ScalarExecuting
    End Sub

    Public Sub ScalarExecuted(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of Object)) Implements IDbCommandInterceptor.ScalarExecuted
    End Sub

    ''' <summary>
    ''' Returns 0 when there is no context or the first one is not an RnDConnection. Such commands
    ''' match only if the remembered ID is also 0.
    ''' </summary>
    Private Function GetConnectionId(contexts As IEnumerable(Of DbContext)) As Integer
        Dim context As DbContext = contexts.FirstOrDefault()
        Dim rndContext As RnDConnection = TryCast(context, RnDConnection)
        If rndContext IsNot Nothing Then
            Return rndContext.ConnectionID
        Else
            Return 0
        End If
    End Function
End Class
