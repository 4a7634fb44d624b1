' Reads and changes the links between a synonym and its regulations. GetRegulations loads the
' synonym and follows its link rows. It fetches each full regulation through a Regulation
' component that is created on first use. UpdateRegulations compares the new list against the old
' one. It adds links that do not exist yet and deletes the links left in the old list, writing an
' audit description for each added or deleted link.
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Sys
Imports RnD.BusinessLayer.EF.Lims
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Public Class SynonymRegulations
   Inherits BusinessObject
   Implements ISynonymRegulations

   ''' <summary>
   ''' Backing field for the Regulation property; it stays Nothing until that property is first
   ''' read.
   ''' </summary>
   Private mRegulation As Component.Regulation

   Friend Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection))
      MyBase.New(aSession)
   End Sub

#Region "getters"
   Friend Function GetRegulations(ByVal aSynonymId As Decimal) As IEnumerable(Of RegulationDTO) Implements ISynonymRegulations.GetRegulations
      'Get synonym
      Dim lSynonym As Model.EF.RndvSyn = Session.Context.RndvSyn().FirstOrDefault(Function(x) x.SY = aSynonymId)
      ' An unknown synonym id is reported with the id in the message rather than returning an
      ' empty list.
      If lSynonym Is Nothing Then
         Throw New Common.Exceptions.BusinessException(String.Format(GetTranslatedException("SynonymNotFound"), aSynonymId))
      End If
      'get regulations ids related to current synonym
      Dim lResult As New List(Of RegulationDTO)
      Dim lIds = lSynonym.RndvRegSyn.ToList
      For Each lItem In lIds
         ' A link row without its regulation is treated as inconsistent data and stops the whole
         ' read.
         If lItem.RndvReg Is Nothing Then
            Throw New BusinessLayer.EF.Exceptions.InconsistencyException(String.Format(GetTranslatedException("RegulationNotFound"), lItem.REG))
         End If
         'get regulation
         Dim lRegulation As RegulationDTO = Regulation.GetFull(lItem.RndvReg.REG)
         ' A regulation for which GetFull returns Nothing is skipped silently.
         If lRegulation IsNot Nothing Then lResult.Add(lRegulation)

      Next

      Return lResult.AsEnumerable
   End Function
#End Region

#Region "updaters"
   Friend Sub UpdateRegulations(ByVal aNewRegulations As List(Of RegulationDTO), ByVal aOldRegulations As List(Of RegulationDTO), ByVal aSynonymId As Decimal?) Implements ISynonymRegulations.UpdateRegulations
      ' The synonym is loaded once; its SHORT_DESC goes into the audit text in both loops below.
      Dim lSynomym As Model.EF.RndvSyn = Session.Context.RndvSyn.FindFast(Session.Context, aSynonymId)

      For Each lRegulation In aNewRegulations
         Dim lOldRegulation As RegulationDTO = aOldRegulations.FirstOrDefault(Function(aX) aX.ID = lRegulation.ID)
         Dim lSynonymRegulationDb As Model.EF.RndvRegSyn = Session.Context.RndvRegSyn.FindFast(Session.Context, lRegulation.ID, aSynonymId)

         ' This changes the caller's old list. Afterwards it holds only regulations that were
         ' dropped. For example, old {1,2,3} and new {2,4} leave {1,3}, which the second loop
         ' unlinks.
         If lOldRegulation IsNot Nothing Then aOldRegulations.Remove(lOldRegulation)
         ' A link is created only when no row exists yet, so an existing link is not duplicated.
         If lSynonymRegulationDb Is Nothing Then

            Dim lNewStudy = New Model.EF.RndvRegSyn With {.REG = lRegulation.ID, .SY = aSynonymId}
            Dim lValues = New Dictionary(Of String, Object)
            lValues.Add("REG_SHORT_DESC", lRegulation.ShortDescription)
            lValues.Add("SYN_SHORT_DESC", lSynomym.SHORT_DESC)
            lNewStudy.WHAT = What.SYNONYM_REGULATION_ADDED.GetDescription()
            ' The audit description is built from WHAT and both short descriptions before the row
            ' is added.
            lNewStudy.SetAuditWhatDescription(lNewStudy.WHAT, Session, , lValues)
            Session.Context.RndvRegSyn.Add(lNewStudy)
         End If
      Next

      For Each lRegulation In aOldRegulations
         Dim lSynonymRegulationDb As Model.EF.RndvRegSyn = Session.Context.RndvRegSyn.FindFast(Session.Context, lRegulation.ID, aSynonymId)
         Dim lValues = New Dictionary(Of String, Object)
         lValues.Add("REG_SHORT_DESC", lRegulation.ShortDescription)
         lValues.Add("SYN_SHORT_DESC", lSynomym.SHORT_DESC)
         ' The removal audit is written onto the row before Remove is called on it.
         lSynonymRegulationDb.WHAT = What.SYNONYM_REGULATION_REMOVED.GetDescription()
         lSynonymRegulationDb.SetAuditWhatDescription(lSynonymRegulationDb.WHAT, Session, , lValues)
         Session.Context.RndvRegSyn.Remove(lSynonymRegulationDb)
      Next
   End Sub
#End Region

#Region "creators"

#End Region

#Region "properties"
   Private ReadOnly Property Regulation As Component.Regulation
      Get
         ' Created lazily once per instance, using this object's session.
         If (mRegulation Is Nothing) Then mRegulation = New Component.Regulation(Session)
         Return mRegulation
      End Get
   End Property
#End Region

End Class
