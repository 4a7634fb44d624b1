' Supplies the WCF service host through a custom factory, so each host it builds also exposes an
' audit client endpoint. The constructor adds that endpoint and records whether this worked.
' OnOpened then registers the endpoint's address with the audit service only in that case, and
' starts processing events that already exist.
Imports System.ServiceModel
Imports System.ServiceModel.Activation
Imports RnD.Common
Imports RnD.EventManager.Configuration
Imports LorriVio.Logger
Imports RnD.Customizations.Interfaces
Imports System.ServiceModel.Channels

''' <summary>
''' ServiceHostFactory - subclassing
''' Creating custom factory and creating our own servicehost
''' </summary>
''' <remarks></remarks>
Public Class DerivedFactory
    Inherits ServiceHostFactory

    ''' <summary>
    ''' WCF hosting calls this when the service is activated, and the service type and base
    ''' addresses are passed unchanged to the derived host.
    ''' </summary>
    Protected Overrides Function CreateServiceHost(ByVal t As Type, ByVal baseAddresses() As Uri) As ServiceHost
        Return New DerivedServiceHost(t, baseAddresses)
    End Function

#Region "Baseclasses"

    Protected Class DerivedServiceHost : Inherits ServiceHost

#Region "Fields"

        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(DerivedServiceHost))

        ''' <summary>
        ''' Service endpoint 
        ''' </summary>
        ''' <remarks></remarks>
        Private ReadOnly mUri As Uri

        ''' <summary>
        ''' Set to True only after the endpoint was added without error; OnOpened reads it to decide
        ''' whether registration is attempted.
        ''' </summary>
        Private ReadOnly mAuditServiceInitialized As Boolean
#End Region

#Region "Public"

        Public Sub New(ByVal t As Type, ByVal baseAddresses() As Uri)
            MyBase.New(t, baseAddresses)

            Try
                ' Endpoints must be added before the host opens, so this runs in the constructor.
                ' An empty base-address array or any failure here is caught and logged, leaving
                ' the host running but unregistered.
                mUri = Messages.Client.AuditServiceClient.GetUniqueUri(baseAddresses(0))

                Me.AddServiceEndpoint(GetType(Messages.Interfaces.IAuditClientHost), New BasicHttpBinding("BasicHttpBinding"), mUri)

                mAuditServiceInitialized = True
            Catch ex As Exception
                sLogger.Error("Failed creating the client endpoint")
            End Try
        End Sub

        Protected Overrides Sub OnOpened()
            MyBase.OnOpened()

            ''Registering the client.
            If mAuditServiceInitialized Then
                ' Runs after MyBase.OnOpened so the endpoint is listening before its address is
                ' announced; a False result is only logged.
                If Not Messages.Client.AuditServiceClient.RegisterClient("EventManager", mUri.AbsoluteUri) Then
                    sLogger.Error("Failed registering the client")
                End If
            End If

            ' Existing events are processed on every open, whether or not registration happened.
            Dim lProcessExisting As New AsyncEventManagerService
            lProcessExisting.ProcessExistingEvents()
        End Sub

#End Region

    End Class

#End Region

End Class
