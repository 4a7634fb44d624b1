' Deletes every info card listed in an event. The details hold pairs keyed "IC-<i>" and
' "ICNODE-<i>", with i counting from 0. The event's first two object ids give the specification id
' and version shared by all cards. For each card, its link row is found in the session context and
' deleted through a SpecificationInfoCard with client notification switched off.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.Model.EF.ExtensionMethods

Namespace EventHandler
Public Class DeleteInfoCardsEventHandler
    Inherits BusinessLayer.EF.Base.SessionObject
    Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler
    Private mEvent As EventData
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(DeleteInfoCardsEventHandler))


    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), aEvent As EventData)
        MyBase.New(aSession)
        mEvent = aEvent

        sLogger.Info("DeleteInfoCardsEventHandler instance created.")
    End Sub

    Public Overridable Sub Process() Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler.Process
        sLogger.Info("DeleteInfoCardsEventHandler: processing started.")
        Dim infoCardKey As String = "IC-"
        Dim icNodeKey As String = "ICNODE-"

        ' Each card takes two details: 6 details give i from 0 to 2, an odd count such as 5 gives
        ' 0 to 1, and 0 or 1 detail runs no iteration.
        For i = 0 To mEvent.EventDetails.Count \ 2 - 1
            Dim currentInfoCardKey = infoCardKey + i.ToString
            Dim icKeyPair = mEvent.EventDetails.Find(Function(x) x.Key = currentInfoCardKey)
            Dim currentInfoCardNodekey = icNodeKey + i.ToString
            Dim icNodeKeyPair = mEvent.EventDetails.Find(Function(x) x.Key = currentInfoCardNodekey)

            Try
                ' If a key for this index is missing, Find returns Nothing and reading Value
                ' throws; the rethrow then stops the remaining cards.
                Dim infoCardId As Decimal = Convert.ToDecimal(icKeyPair.Value)
                Dim infoCardNode As Decimal = Convert.ToDecimal(icNodeKeyPair.Value)

                ' The first two object ids are the same for every card in the event; only the
                ' card id and node vary.
                Dim specificationId = mEvent.ObjectIdsArray(0)
                Dim specificationVersion = mEvent.ObjectIdsArray(1)

                Dim link As Model.EF.RndvSpIc = Session.Context.RndvSpIc.FindFast(Session.Context, specificationId, specificationVersion, infoCardId, infoCardNode)
                Dim infoCardObject As New DomainModel.SpecificationInfoCard(Session, link)
                infoCardObject.SetNofifyClient(False)
                infoCardObject.Delete()
            Catch ex As Exception
                Throw ex
            End Try
        Next
    End Sub

End Class
End Namespace
