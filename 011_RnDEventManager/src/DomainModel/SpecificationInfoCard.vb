' Wraps a specification info card entity (RndvSpIc) with links to its info fields, its parent
' specification and a history helper, each built on first use. Delete first checks whether the
' parent specification allows modification. It then removes the card and its access rights in two
' saves, records a history entry on the parent and notifies the browser unless SetNofifyClient
' turned that off. A status change writes to the entity and queues a
' SpecificationInfoCardActivated event.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.SaveHooks
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.DomainModel.Interfaces
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.Messages.Interfaces.Data
Imports RnD.Model.EF
Imports System.Data.Entity
Imports System.Collections.Generic

Namespace DomainModel
  Public Class SpecificationInfoCard
    Inherits GenericDomainObject(Of RndvSpIc)
    Implements INotifyClient, IRemovableObject


#Region " Private Fields "
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(SpecificationInfoCard))

    ''' <summary>
    ''' True by default, so Delete notifies the browser unless SetNofifyClient(False) is called
    ''' first. It gates both the success and the failure messages.
    ''' </summary>
    Private mNotifyClient As Boolean = True
    Private mInfoFields As List(Of SpecificationInfoField)
    Private mSpecification As Specification
    Private mHistory As History.History

    Private mDeleteSpecificationUtils As DeleteSpecificationUtils

#End Region

#Region " Constructors "

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aSpecificationInfoCard As RndvSpIc)
      MyBase.New(aSession, aSpecificationInfoCard)
    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Built once from RndvSpIis and then cached. Each wrapper shares this card's session.
    ''' </summary>
    Public ReadOnly Property InfoFields As List(Of SpecificationInfoField)
      Get
        If mInfoFields Is Nothing Then
          mInfoFields = Entity.RndvSpIis.ToList().
                        Select(Function(aSpIi) New SpecificationInfoField(MyBase.Session, aSpIi)).
                        ToList()
        End If

        Return mInfoFields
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
    ''' Builds a new Specification wrapper around the entity's RndvSp. It is a separate instance
    ''' from any Specification whose InfoCards list produced this card.
    ''' </summary>
    Public ReadOnly Property Specification As Specification
      Get
        If mSpecification Is Nothing Then
          mSpecification = New Specification(Session, Entity.RndvSp)
        End If

        Return mSpecification
      End Get
    End Property

    Public ReadOnly Property HistoryObject As History.History
      Get
        If mHistory Is Nothing Then
          mHistory = New History.History(Session)
        End If

        Return mHistory
      End Get
    End Property

    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.NotSet.GetDescription())
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.SpecificationInfoCardActivated, EventManagerConfiguration.Instance.EventManagerName))
    End Sub

    Public Sub Delete() Implements IRemovableObject.Delete
      Dim lSpecificationInfoCard As RndvSpIc = Entity

      ' The parent specification is looked up by SP and SP_VERSION rather than through the
      ' navigation property. The code assumes a matching row exists, because the result is used
      ' without a null check.
      Dim lRndvSp As RndvSp = (From x As RndvSp In Session.Context.RndvSp
                               Where x.SP = lSpecificationInfoCard.SP AndAlso
                               x.SP_VERSION = lSpecificationInfoCard.SP_VERSION).FirstOrDefault()

      ' Deletion goes ahead only when the parent allows modification. Otherwise nothing is removed
      ' or saved and no exception is thrown, so the caller learns of the refusal only through the
      ' log and the browser messages.
      If lRndvSp.ALLOW_MODIFY = AllowModify.Yes Then
        DeleteSpecUtils.DeleteInfoCard(lSpecificationInfoCard)

        ' The history entry is added to the parent specification before the first SaveChanges. Its
        ' text is built from the card's IC_SHORT_DESC, IC and ICNODE values.
        HistoryObject.AddHistoryToEntity(lRndvSp, What.SpecificationInfoCardDeleted.GetDescription(),
                                             $"InfoCard with Short description:'{lSpecificationInfoCard.IC_SHORT_DESC}', " +
                                             $"ID:'{lSpecificationInfoCard.IC}', ICNODE:'{lSpecificationInfoCard.ICNODE}' has been deleted.", "InfoCardDeleted")
        Try
          sLogger.Info("Deleting Specification infocard and infofields")
          Session.Context.SaveChanges()

          DeleteSpecUtils.DeleteInfoCardAccessRights(lSpecificationInfoCard)
          sLogger.Info("Deleting SpecificationInfocard and infofield access rights")
          Session.Context.SaveChanges()

          ' On success the browser gets an information message first and then a forceRefresh
          ' message.
          If mNotifyClient Then
            Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, NotificationType.Information, New NotificationMessage() With {.Message = "notifiers.SpecificationInfoCardDeleteSucceeded"})

            Dim lForceRefresh = New With {.Message = "forceRefresh"}
            Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, NotificationType.ForceRefresh, lForceRefresh)
          End If
        Catch aEx As Exception
          sLogger.Info("Deleting SpecificationInfocard failed.")
          If mNotifyClient Then
            Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, NotificationType.Error, New NotificationMessage() With {.Message = "notifiers.SpecificationInfoCardDeleteFailed"})
          End If
          Throw aEx
        End Try
      Else
        sLogger.Info("Deleting SpecificationInfocard failed.")
        If mNotifyClient Then
          Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, NotificationType.Error, New NotificationMessage() With {.Message = "notifiers.SpecificationInfoCardDeleteFailed"})

          Dim lForceRefresh = New With {.Message = "forceRefresh"}
          Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, NotificationType.ForceRefresh, lForceRefresh)
        End If
      End If
    End Sub

    Public Sub SetNofifyClient(value As Boolean) Implements INotifyClient.SetNofifyClient
      mNotifyClient = value
    End Sub

#End Region

  End Class

End Namespace
