' Wraps a specification entity (RndvSp) as a removable domain object. Its info cards are exposed
' as SpecificationInfoCard wrappers that share this object's session. Deletion is handed to
' DeleteSpecificationUtils in two saved steps. A status change writes to the entity and queues a
' SpecificationActivated event in the session's event tree.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.SaveHooks
Imports RnD.Common.Enums
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.DomainModel.Interfaces
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.Messages.Interfaces.Data
Imports RnD.Model.EF
Imports System.Collections.Generic
Imports RnD.Common

Namespace DomainModel
  Public Class Specification
    Inherits GenericDomainObject(Of RndvSp)
    Implements IRemovableObject


#Region " Private Fields "
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(Specification))

    Private mInfoCards As List(Of SpecificationInfoCard)

    Private mDeleteSpecificationUtils As DeleteSpecificationUtils

#End Region

#Region " Constructors "

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aSpecification As RndvSp)
      MyBase.New(aSession, aSpecification)
    End Sub

#End Region


#Region " Public Properties "
    ''' <summary>
    ''' Built once from the entity's RndvSpIcs collection and then cached. Cards added to or removed
    ''' from the entity later do not appear in this list.
    ''' </summary>
    Public ReadOnly Property InfoCards As List(Of SpecificationInfoCard)
      Get
        If mInfoCards Is Nothing Then
          mInfoCards = Entity.RndvSpIcs.ToList().Select(Function(aSpIc) New SpecificationInfoCard(MyBase.Session, aSpIc)).ToList()
        End If

        Return mInfoCards
      End Get
    End Property
#End Region


#Region " Private Properties "
    Private ReadOnly Property DeleteSpecUtils() As DeleteSpecificationUtils
      Get
        If mDeleteSpecificationUtils Is Nothing Then
          mDeleteSpecificationUtils = New DeleteSpecificationUtils(Session)
        End If

        Return mDeleteSpecificationUtils
      End Get
    End Property
#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Removes the specification's content and saves, then removes access rights and saves again.
    ''' The access-rights step runs only after the first save succeeds. If the second step fails,
    ''' the first save has already gone through. Any exception is logged, reported to the browser as
    ''' notifiers.SpecificationDeleteFailed and rethrown to the caller. No success notification is
    ''' sent.
    ''' </summary>
    Public Sub Delete() Implements IRemovableObject.Delete
      Dim lSpecification As RndvSp = Entity

      DeleteSpecUtils.DeleteSpecification(lSpecification)

      Try
        sLogger.Info("Deleting Specification infocards, infofields")
        Session.Context.SaveChanges()

        DeleteSpecUtils.DeleteSpecificationAccessRights(lSpecification)
        sLogger.Info("Deleting Specification and infofield access rights")
        Session.Context.SaveChanges()
      Catch aEx As Exception
        sLogger.Info("Deleting Specification failed.")
        Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, NotificationType.Error, New NotificationMessage() With {.Message = "notifiers.SpecificationDeleteFailed"})
        Throw aEx
      End Try

    End Sub
#End Region

#Region " Protected Methods "

    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.NotSet.GetDescription())
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.SpecificationActivated, EventManagerConfiguration.Instance.EventManagerName))
    End Sub

#End Region


  End Class
End Namespace
