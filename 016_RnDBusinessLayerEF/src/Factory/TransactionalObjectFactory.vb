' Extends the event-aware factory with two switches, PreventSaveChanges and PreventDispose, that
' turn the SaveChanges and Dispose overrides into no-ops while set, and opens database
' transactions on the factory session's EF context. A caller can set the switches so that nested
' code calling SaveChanges or Dispose leaves the session untouched until the switches are cleared.
Imports System.Data.Entity
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Factory
Imports RnD.Common.Enums
Imports RnD.Common.TimeZone
Imports RnD.Model.EF

Namespace Factory
    Friend Class TransactionalObjectFactory
        Inherits EventAwareObjectFactory
        Implements ITransactionalObjectFactory

#Region " Constructor "

        Public Sub New(aConnectionName As String, aDatabaseAccessMode As Global.RnD.Common.Enums.DatabaseAccessMode, aTimeZoneId As Global.RnD.Common.TimeZone.TimeZoneId, aEventManagerType As Global.RnD.Common.Enums.EventManagerType, aTask As String, aTaskType As String, Optional aBrowserGuid As Guid = Nothing, Optional aUseDataLanguagePref As NullableBool = NullableBool.Undefined, Optional aDataLanguage As String = Nothing, Optional aUserAppLanguagePref As String = Nothing, Optional aSourceConnectionName As String = Nothing)
            MyBase.New(aConnectionName, aDatabaseAccessMode, aTimeZoneId, aEventManagerType, aTask, aTaskType, aBrowserGuid, aUseDataLanguagePref, aDataLanguage, aUserAppLanguagePref, aSourceConnectionName)

            ' Both switches start off, so a new instance saves and disposes exactly like its base
            ' class.
            PreventDispose = False
            PreventSaveChanges = False
        End Sub

#End Region

#Region " Methods "

        <Log(AttributeExclude:=True)>
        Public Overrides Sub SaveChanges(Optional aReason As String = Nothing, Optional aProcessEvents As Boolean = True)
            ' While set, nothing is saved and no events are processed, because the base
            ' SaveChanges does both.
            If Not PreventSaveChanges Then
                MyBase.SaveChanges(aReason, aProcessEvents)
            End If
        End Sub

        Public Function BeginTransaction() As IRDNLTransaction Implements ITransactionalObjectFactory.BeginTransaction
            ' The transaction is begun on the session's EF database and returned wrapped.
            Return New LORRIVIOTransaction(mFactorySession.Context.Database.BeginTransaction())
        End Function

        Public Property PreventDispose As Boolean Implements ITransactionalObjectFactory.PreventDispose

        Public Property PreventSaveChanges As Boolean Implements ITransactionalObjectFactory.PreventSaveChanges

        <Log(AttributeExclude:=True)>
        Protected Overrides Sub Dispose(aDisposing As Boolean)
            ' While set, the base disposal is skipped entirely, leaving the session usable.
            If Not PreventDispose Then
                MyBase.Dispose(aDisposing)
            End If
        End Sub

#End Region

    End Class
End Namespace
