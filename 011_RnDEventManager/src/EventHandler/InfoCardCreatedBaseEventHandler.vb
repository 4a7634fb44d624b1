' Handles an info-card-created event by passing its session and event to a DefaultEventHandler and
' running it, adding no behaviour of its own.
Imports Rnd.BusinessLayer.EF.Base
Imports Rnd.BusinessLayer.EF.EventManager
Imports Rnd.BusinessLayer.EF.Interfaces
Imports Rnd.BusinessLayer.Interfaces.EventHandler
Imports Rnd.Model.EF

Namespace EventHandler

   Public Class InfoCardCreatedBaseEventHandler
      Inherits SessionObject
      Implements IEventHandler

      Private mEvent As EventData

      Public Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection), ByVal aEvent As EventData)
         MyBase.New(aSession)
         mEvent = aEvent
      End Sub

      ''' <summary>
      ''' Because Process is Protected, outside callers reach it only through the IEventHandler
      ''' interface.
      ''' </summary>
      Protected Sub Process() Implements IEventHandler.Process

         Dim vDefaultEventHandler As New DefaultEventHandler(Session, mEvent)

         vDefaultEventHandler.Process()

      End Sub

   End Class

End Namespace
