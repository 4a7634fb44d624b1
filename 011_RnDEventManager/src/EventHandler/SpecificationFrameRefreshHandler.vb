' Reapplies the frame of the specification named by an event, reevaluates its info field
' calculations, and notifies the browser session of the outcome. The frame change is saved before
' the calculations are evaluated and saved again afterwards. A failure during evaluation therefore
' leaves the frame change already committed. Whether the steps succeed or fail, the entity is then
' marked as modifiable again.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.ServiceLocator
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common.Enums
Imports RnD.EventManager.DomainModel
Imports RnD.EventManager.Utils
Imports RnD.Messages.Interfaces.Data
Imports RnD.Model.EF

Namespace EventHandler
    Friend Class SpecificationFrameRefreshHandler
        Inherits SessionObject
        Implements IEventHandler

        Private mEvent As EventData
        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(EventManager.EventHandler.SpecificationFrameRefreshHandler))

        Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection), ByVal aEvent As EventData)
            MyBase.New(aSession)

            mEvent = aEvent

            sLogger.Info("SpecificationFrameRefreshHandler instance created")
        End Sub

        Public Sub Process() Implements IEventHandler.Process
            sLogger.Info("SpecificationFrameRefreshHandler: processing started.")

            Dim spec As RndvSp = DirectCast(New DomainObjectFactory(Session).Create(mEvent), DomainModel.Specification).Entity
            Dim specLayer As ISpecification = ServiceLocator.Instance.GetBelmebexFactory(Session).Specification
            Try
                ' If CONTEXT has no value, reading Value throws InvalidOperationException, which
                ' the Catch reports as a failed refresh.
                specLayer.ChangeFrame(spec.SP, spec.SP_VERSION, spec.FR, -1D, spec.CONTEXT.Value)
                ' Saving here commits the new frame before the calculations run against it.
                Session.Context.SaveChanges()
                specLayer.EvaluateInfoFieldCalculations(spec.SP, spec.SP_VERSION, False)
                Session.Context.SaveChanges()
                SendFrameRefreshSucceededMessage(spec)
            Catch ex As Exception
                sLogger.Error("SpecificationFrameRefreshHandler: processing failed.", ex)
                SendFrameRefreshFailedMessage(spec)
            End Try

            ' This runs on both the success and the failure path. No SaveChanges follows in this
            ' method, so the change is only pending in the context on return.
            spec.ALLOW_MODIFY = AllowModify.Yes
        End Sub

        Private Sub SendFrameRefreshSucceededMessage(ByVal aSpec As RndvSp)
            Utils.Utils.SendMessage(
                Me.Session.ConnectionName,
                Me.Session.BrowserGuid,
                NotificationType.Success,
                New Utils.NotificationMessage With {
                .Message = "notifiers.FrameRefreshSucceeded",
                .Arguments = GetMessageArguments(aSpec)
            })
        End Sub

        Private Sub SendFrameRefreshFailedMessage(ByVal aSpec As RndvSp)
            Utils.Utils.SendMessage(
                Me.Session.ConnectionName,
                Me.Session.BrowserGuid,
                NotificationType.Error,
                New Utils.NotificationMessage With {
                .Message = "notifiers.FrameRefreshFailed",
                .Arguments = GetMessageArguments(aSpec)
            })
        End Sub

        ''' <summary>
        ''' Arguments for both messages: the specification description first, then its version as
        ''' text.
        ''' </summary>
        Private Function GetMessageArguments(ByVal aSpec As RndvSp) As List(Of String)
            Return New List(Of String) From
            {
                  aSpec.DESCRIPTION,
                  aSpec.SP_VERSION.ToString
            }
        End Function
    End Class
End Namespace
