Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.EventManager.DomainModel.Interfaces
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.Model.EF

Namespace DomainModel
  ''' <summary>
  ''' Domain object for a specification info field. A status change queues no event; Delete
  ''' removes the field and its access rights and records history on the parent specification.
  ''' </summary>
  Public Class SpecificationInfoField
    Inherits GenericDomainObject(Of RndvSpIi)
    Implements IRemovableObject

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(SpecificationInfoField))

    Private mInfoCard As SpecificationInfoCard
    Private mHistory As History.History
    ''' <summary>
    ''' Built on first use by DeleteSpecUtils, and the same helper serves both removal steps in
    ''' Delete.
    ''' </summary>
    Private mDeleteSpecificationUtils As DeleteSpecificationUtils

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aSpecificationInfoField As RndvSpIi)
      MyBase.New(aSession, aSpecificationInfoField)
    End Sub

    Public ReadOnly Property InfoCard As SpecificationInfoCard
      Get
        If mInfoCard Is Nothing Then
          ' Wraps the navigation row in a new SpecificationInfoCard, which is separate from any
          ' card object that created this field.
          mInfoCard = New SpecificationInfoCard(Session, Entity.RndvSpIc)
        End If

        Return mInfoCard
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

    Private ReadOnly Property DeleteSpecUtils() As DeleteSpecificationUtils
      Get
        If mDeleteSpecificationUtils Is Nothing Then
          mDeleteSpecificationUtils = New DeleteSpecificationUtils(Session)
        End If

        Return mDeleteSpecificationUtils
      End Get
    End Property

    ''' <summary>
    ''' As for the info card, the field is deleted only while the parent specification's
    ''' ALLOW_MODIFY is Modified; content and access rights are saved in two steps.
    ''' </summary>
    Public Sub Delete() Implements IRemovableObject.Delete
      Dim lSpecificationInfoField As RndvSpIi = Entity

      ' Finds the parent specification row for this field's SP and SP_VERSION through the
      ' session's context.
      Dim lRndvSp As RndvSp = (From x As RndvSp In Session.Context.RndvSp
                               Where x.SP = lSpecificationInfoField.SP AndAlso
                               x.SP_VERSION = lSpecificationInfoField.SP_VERSION).FirstOrDefault()

      ' Any value other than AllowModify.Yes logs and returns before anything is marked removed,
      ' so no history is written and nothing is saved.
      If lRndvSp.ALLOW_MODIFY <> AllowModify.Yes Then
        sLogger.Info("Deleting SpecificationInfofield skipped: the specification cannot be modified.")
        Return
      End If

      ' Only marks rows as removed: the field's language rows, its document rows when it is a
      ' document list view, and the field itself.
      DeleteSpecUtils.DeleteInfoField(lSpecificationInfoField)
      ' History goes on the specification row, not on the field being removed; the text records
      ' the field's short description, II and IINODE.
      HistoryObject.AddHistoryToEntity(lRndvSp, What.InfoFieldDeleted.GetDescription(),
                                       $"InfoField with Short description:'{lSpecificationInfoField.II_SHORT_DESC}', " +
                                       $"ID:'{lSpecificationInfoField.II}', IINODE:'{lSpecificationInfoField.IINODE}' has been deleted.", "InfoFieldDeleted")

      sLogger.Info("Deleting Specification infofield")
      ' The first save commits the field removal and its history entry together.
      Session.Context.SaveChanges()

      ' Rights are matched on SP, SP_VERSION, ICNODE and IINODE, and are removed only after the
      ' content save above; the second save commits them on their own.
      DeleteSpecUtils.DeleteInfoFieldAccessRights(lSpecificationInfoField)
      sLogger.Info("Deleting Specification infofield access rights")
      Session.Context.SaveChanges()
    End Sub

    ''' <summary>
    ''' No event is queued on a status change; the only effect is on history recording for this row.
    ''' </summary>
    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.DisableHistory(Entity)
    End Sub

  End Class

End Namespace
