' Creates a new version of the specification named by an event, records the event's user as its
' creator, and tells the originating browser session whether this worked. Process gets the entity
' through DomainObjectFactory and asks the specification layer for the new version.
' SetCreatedByForNewVersionOfTheSpec then edits the tracked new row, and a single SaveChanges
' commits both. Any exception in these steps is logged and reported as an error notification
' instead of being rethrown.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.ServiceLocator
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.EventManager.DomainModel
Imports RnD.Messages.Interfaces.Data
Imports RnD.Model.EF

Namespace EventHandler
    Friend Class SpecificationCreateNewVersionHandler
        Inherits SessionObject
        Implements IEventHandler

        Private mEvent As EventData
        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(SpecificationCreateNewVersionHandler))

        Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection), ByVal aEvent As EventData)
            MyBase.New(aSession)

            mEvent = aEvent

            sLogger.Info("SpecificationCreateNewVersionHandler instance created")
        End Sub

        ''' <summary>
        ''' Message key sent to the client as the notification text; GetMessageArguments supplies
        ''' its arguments.
        ''' </summary>
        Private ReadOnly Property SuccessMessage As String
            Get
                Return "notifiers.CreateNewVersionSucceeded"
            End Get
        End Property

        Private ReadOnly Property FailedMessage As String
            Get
                Return "notifiers.CreateNewVersionFailed"
            End Get
        End Property

        Public Sub Process() Implements IEventHandler.Process
            sLogger.Info("SpecificationCreateNewVersionHandler: processing started.")

            ' The entity is resolved outside the Try, so a failure here reaches the caller and
            ' sends no notification.
            Dim spec As RndvSp = DirectCast(New DomainObjectFactory(Session).Create(mEvent), DomainModel.Specification).Entity
            Dim specLayer As ISpecification = ServiceLocator.Instance.GetBelmebexFactory(Session).Specification
            Try
                Dim specNewVersion As SpecificationFullDTO = specLayer.CreateNewVersion(spec.SP, spec.SP_VERSION)
                ' This step must come before SaveChanges so that the creator change is saved
                ' together with the new version.
                SetCreatedByForNewVersionOfTheSpec(spec.SP, specNewVersion.Version)
                Session.Context.SaveChanges()
                ' The arguments use the source entity, so copying version 3 reports version 3, not
                ' the new version number.
                SendMessage(spec, SuccessMessage, NotificationType.Success)
            Catch ex As Exception
                sLogger.Error("SpecificationCreateNewVersionHandler: creating a new version of spec with id " & spec.SP.ToString & " failed.", ex)
                SendMessage(spec, FailedMessage, NotificationType.Error)
            End Try

        End Sub

        Private Sub SendMessage(ByVal aSpec As Model.EF.RndvSp, ByVal aMessage As String, ByVal aMessageType As NotificationType)
            Utils.Utils.SendMessage(
                Me.Session.ConnectionName,
                Me.Session.BrowserGuid,
                aMessageType,
                New Utils.NotificationMessage With {
                .Message = aMessage,
                .Arguments = GetMessageArguments(aSpec)
            })
        End Sub

        Private Function GetMessageArguments(ByVal aSpec As RndvSp) As List(Of String)
            Return New List(Of String) From
            {
                  aSpec.DESCRIPTION,
                  aSpec.SP_VERSION.ToString
            }
        End Function

        ''' <summary>
        ''' A missing version number or an untracked row is only logged; the new version is still
        ''' saved and success is still reported.
        ''' </summary>
        Private Sub SetCreatedByForNewVersionOfTheSpec(ByVal aSpecId As Decimal, ByVal aSpecVersion As Decimal?)
            If Not aSpecVersion Is Nothing Then
                ' Only the context's Local cache is searched, with no database query, so the new
                ' row is found only if the specification layer added or loaded it into this
                ' context.
                Dim rndvSpec As RndvSp = Session.Context.RndvSp.Local.FirstOrDefault(Function(x) x.SP = aSpecId AndAlso x.SP_VERSION = aSpecVersion.Value)
                If Not rndvSpec Is Nothing Then
                    rndvSpec.CREATED_BY = mEvent.UserName
                Else
                    sLogger.Error("The new version of the spec with id " & aSpecId.ToString & " was not found. Created by property won't be overwritten")
                End If
            Else
                sLogger.Error("The new specification version is not found for spec with id " & aSpecId.ToString & ". Created by property won't be overwritten")
            End If
        End Sub
    End Class
End Namespace
