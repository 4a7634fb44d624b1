Imports System.Data.Entity

''' <summary>
''' Disables auto detect changes for the given context and resets to the original value when it's disposed.
''' </summary>
Public Class DisableAutoDetectChangesScope : Implements IDisposable

  Private ReadOnly mContext As DbContext
  Private ReadOnly mOriginalAutoDetectChangesValue As Boolean
  Private mIsDisposed As Boolean = False

  Public Sub New(aContext As DbContext)
    mContext = aContext
    mOriginalAutoDetectChangesValue = mContext.Configuration.AutoDetectChangesEnabled
    mContext.Configuration.AutoDetectChangesEnabled = False
  End Sub

  Protected Overridable Sub Dispose(aDisposing As Boolean)
    If Not mIsDisposed Then
      If aDisposing Then
        mContext.Configuration.AutoDetectChangesEnabled = mOriginalAutoDetectChangesValue
      End If

      mIsDisposed = True
    End If
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
End Class
