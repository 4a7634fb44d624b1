Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.TimeZone
Imports RnD.Model.EF
Imports PostSharp.Patterns.Diagnostics
Imports LorriVio.Logger

Namespace Factory
    Friend Class EventAwareObjectFactory
        Inherits BusinessObjectFactory
        Implements IEventAwareObjectFactory

        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(EventAwareObjectFactory))

#Region " Data Members "

        ''' <summary>
        ''' Determines which type of event manager client will be created to notify an 
        ''' object factory session and therefore an ORM context instance and a transacion.
        ''' </summary>
        Private mEventManagerType As EventManagerType = EventManagerType.ClusterNode

#End Region

#Region " Constructors "

        Public Sub New(aConnectionName As String, aDatabaseAccessMode As DatabaseAccessMode, aTimeZoneId As TimeZoneId, aEventManagerType As EventManagerType, aTask As String, aTaskType As String, Optional aBrowserGuid As Guid = Nothing, Optional aUseDataLanguagePref As NullableBool = NullableBool.Undefined, Optional aDataLanguage As String = Nothing, Optional aUserAppLanguagePref As String = Nothing, Optional aSourceConnectionName As String = Nothing, Optional aIsGsmSession As Boolean = False)
            MyBase.New(aConnectionName, aDatabaseAccessMode, aTimeZoneId, aTask, aTaskType, aBrowserGuid, aUseDataLanguagePref, aDataLanguage, aUserAppLanguagePref, aSourceConnectionName, aIsGsmSession)

            ' Constructors that take no event manager type keep the ClusterNode default.
            mEventManagerType = aEventManagerType
        End Sub

        Public Sub New(aConnectionName As String, aDataBaseAccessMode As DatabaseAccessMode, aTimeZoneId As TimeZoneId, Optional aIsGsmSession As Boolean = False)
            MyBase.New(aConnectionName, aDataBaseAccessMode, aTimeZoneId, aIsGsmSession)
        End Sub

        Public Sub New(aConnection As ISession(Of RnDConnection))
            MyBase.New(aConnection)
        End Sub

        Public Sub New(ByVal aConnectionName As String, ByVal aDatabaseAccessMode As DatabaseAccessMode, ByVal aEventManagerType As EventManagerType, ByVal aTimeZoneId As TimeZoneId, Optional aIsGsmSession As Boolean = False)

            MyBase.New(aConnectionName, aDatabaseAccessMode, aTimeZoneId, aIsGsmSession)

            mEventManagerType = aEventManagerType
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' When the object factory session is finished, this method is called to get the updates in the current 
        ''' session reinitialized in case of the session has failed.
        ''' It notifies not only the current transaction but also all the underlying transactions that have been 
        ''' generated in a transactional session (creating a session using BeginTransaction method off object factory).
        ''' </summary>
        <Log(AttributeExclude:=True)>
        Public Overrides Sub SaveChanges(Optional aReason As String = Nothing, Optional aProcessEvents As Boolean = True)

            ' Saving comes first, so if it throws, no events are sent for changes that were not
            ' stored.
            SaveChangesWithoutProcessingEvents(aReason)

            ' Passing False lets a caller save now and call ProcessEvents later itself.
            If aProcessEvents Then
                ProcessEvents()
            End If
        End Sub

        ''' <summary>
        ''' When the object factory session is finished, this method is called to get the updates in the current 
        ''' session reinitialized in case of the session has failed.
        ''' </summary>
        <Log(AttributeExclude:=True)>
        Public Sub SaveChangesWithoutProcessingEvents(Optional aReason As String = Nothing) Implements IEventAwareObjectFactory.SaveChangesWithoutProcessingEvents

            MyBase.SaveChanges(aReason)

        End Sub

        ''' <summary>
        ''' Processes all events.
        ''' </summary>
        <Log(AttributeExclude:=True)>
        Public Sub ProcessEvents() Implements IEventAwareObjectFactory.ProcessEvents

            ' This is declared outside the Try so the Catch can abort a client that was already
            ' created.
            Dim lEventManager As EventManager.RoutingEventManagerClient = Nothing

            Try

                lEventManager = New EventManager.RoutingEventManagerClient(mEventManagerType)

                sLogger.InfoFormat("Sending notification to the EventManager: TransactionId: {0}, Connection name: {1}", mFactorySession.TransactionId, mFactorySession.ConnectionName)

                ' The session's own transaction is notified first, then each underlying one, all
                ' through the same client.
                lEventManager.ProcessEvents(mFactorySession.TransactionId, mFactorySession.ConnectionName, mFactorySession.TimeZoneId, mFactorySession.User.DatabaseUser, mFactorySession.BrowserGuid, False)

                Dim lTransactionId As Long

                ' When there are no underlying transactions, only the main transaction is
                ' notified.
                For Each lTransactionId In mFactorySession.UnderlyingTransactionIds

                    sLogger.InfoFormat("Sending notification to the EventManager: TransactionId: {0}, Connection name: {1}", lTransactionId, mFactorySession.ConnectionName)

                    lEventManager.ProcessEvents(lTransactionId, mFactorySession.ConnectionName, mFactorySession.TimeZoneId, mFactorySession.User.DatabaseUser, mFactorySession.BrowserGuid, False)

                Next

                ' Close runs only when every notification succeeded; the failure path calls Abort
                ' instead.
                lEventManager.Close()

            Catch ex As Exception

                ' A failure part-way leaves earlier transactions notified and later ones not. The
                ' changes are already saved and are not undone.
                sLogger.Error("An error has occurred during the EventManager notification process.", ex)

                If lEventManager IsNot Nothing Then

                    lEventManager.Abort()

                End If
                ' Rethrowing keeps the original stack trace, so the caller still sees the failure
                ' after it has been logged.
                Throw

            End Try

        End Sub

        ''' <summary>
        ''' A new client is created on each ProcessEvents call, so a change here affects only later
        ''' calls.
        ''' </summary>
        Property EventManagerType() As EventManagerType Implements IEventAwareObjectFactory.EventManagerType
            <Log(AttributeExclude:=True)>
            Get
                Return mEventManagerType
            End Get
            <Log(AttributeExclude:=True)>
            Set(aValue As EventManagerType)

                mEventManagerType = aValue

            End Set
        End Property

#End Region

    End Class
End Namespace
