' Replans a training in response to an event. The training id is read from the event's
' "TrainingId" detail, and the work is delegated to a Training business object that shares this
' handler's session.
Imports System.Globalization
Imports RnD.BusinessLayer.EF.CompetenceManagement
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.EventManager.Utils
Imports RnD.Model.EF
Namespace EventHandler
    Public Class ReplantTrainingEventHandler
        Inherits SessionObject
        Implements IEventHandler

#Region " Variables "

        Private ReadOnly mEvent As EventData

#End Region

#Region " Constructor "

        Public Sub New(aSession As ISession(Of RnDConnection),
                       aEvent As EventData)
            MyBase.New(aSession)
            mEvent = aEvent
        End Sub

#End Region

#Region "Methods"

        Public Sub Process() Implements IEventHandler.Process
            ' The invariant culture makes the conversion independent of the server locale, so a
            ' value such as "12.0" always parses as twelve.
            Dim lTrainingId As Decimal = Convert.ToDecimal(mEvent.EventDetails.Find(Function(x) x.Key.Equals("TrainingId")).Value, CultureInfo.InvariantCulture)
            Dim lTraining As Training = New Training(MyBase.Session)
            lTraining.ReplanTraining(lTrainingId)
        End Sub

#End Region

    End Class
End Namespace
