Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace EventHandler
  ''' <summary>
  ''' Initializes an object that a GSM session created: the object's lifecycle is evaluated, so a
  ''' record without a status is moved through its initial transition like any other object.
  ''' </summary>
  Public Class GSMInitializeObjectEventHandler : Inherits DefaultEventHandler

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEvent As EventData)
      MyBase.New(aSession, aEvent)
    End Sub

  End Class
End Namespace
