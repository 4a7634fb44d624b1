' Stages the deletion of a scheduler event and its dependent rows in the session's Entity
' Framework context; nothing here saves changes. Deletion runs bottom up: each info card's info
' fields first, with their language rows and, for document list views, their documents; then the
' card's language rows and the card; then test plans; then the event. Access rights are removed by
' a separate method.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF

Namespace Utils
    Public Class DeleteSchedulerEventUtils
        Inherits SessionObject
        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Sub DeleteSchedulerEvent(aRndvSchEv As RndvSchEv)
            ' The navigation collection is copied to a list first, since removing entities can
            ' alter it while the loop is still running.
            Dim lRndvSchEvIiList = aRndvSchEv.RndvSchEvIc.ToList()
            For Each lRndvSchEvIi In lRndvSchEvIiList
                DeleteInfoCard(lRndvSchEvIi)
            Next

            Dim lRndvSchEvTestPlanList = aRndvSchEv.RndvSchEvTestPlan.ToList()
            Session.Context.RndvSchEvTestPlan.RemoveRange(lRndvSchEvTestPlanList)

            Session.Context.RndvSchEv.Remove(aRndvSchEv)
        End Sub

        ''' <summary>
        ''' Info fields go before their card, so a card is never removed while its fields are still
        ''' attached.
        ''' </summary>
        Public Sub DeleteInfoCard(aRndvIc As RndvSchEvIc)
            Dim lEV = aRndvIc.EV
            Dim lIC = aRndvIc.IC
            Dim lICNODE = aRndvIc.ICNODE

            Dim lIiList = aRndvIc.RndvSchEvIis.ToList()
            For Each lIi In lIiList
                DeleteInfoField(lIi)
            Next

            DeleteInfoCardAndRelations(aRndvIc)
        End Sub


        Public Sub DeleteInfoField(aRndvSchEvIi As RndvSchEvIi)
            DeleteInfoFieldRelations(aRndvSchEvIi)
            Session.Context.RndvSchEvIi.Remove(aRndvSchEvIi)
        End Sub

        Private Sub DeleteInfoCardAndRelations(lInfoCard As RndvSchEvIc)
            DeleteInfoCardRelatedRelations(lInfoCard)
            Session.Context.RndvSchEvIc.Remove(lInfoCard)
        End Sub

        Private Sub DeleteInfoFieldRelations(aRndvSchEvIi As RndvSchEvIi)
            ' Language rows are found by querying the context on all four keys (EV, IC, ICNODE,
            ' IINODE), not through a navigation property.
            Dim lRelatedIiLang = Session.Context.RndvSchEvIiLang.Where(Function(x) x.EV = aRndvSchEvIi.EV AndAlso x.IC = aRndvSchEvIi.IC AndAlso x.ICNODE = aRndvSchEvIi.ICNODE AndAlso x.IINODE = aRndvSchEvIi.IINODE).ToList
            Session.Context.RndvSchEvIiLang.RemoveRange(lRelatedIiLang)

            ' Documents are removed only for the document list view, and only when the collection
            ' is set.
            If aRndvSchEvIi.DSP_TP = Common.Enums.DisplayType.DocumentListView AndAlso aRndvSchEvIi.RndvSchEvIiDc IsNot Nothing Then
                Session.Context.RndvSchEvIiDc.RemoveRange(aRndvSchEvIi.RndvSchEvIiDc)
            End If
        End Sub

        Private Sub DeleteInfoCardRelatedRelations(lInfoCard As RndvSchEvIc)
            ' Card language rows match on three keys; field-level rows were already handled in
            ' DeleteInfoFieldRelations.
            Dim lRelatedInfoCard = Session.Context.RndvSchEvIcLang.Where(Function(x) x.EV = lInfoCard.EV AndAlso x.IC = lInfoCard.IC AndAlso x.ICNODE = lInfoCard.ICNODE).ToList
            Session.Context.RndvSchEvIcLang.RemoveRange(lRelatedInfoCard)
        End Sub

        ''' <summary>
        ''' Matches on EV alone, so one call removes field-level, card-level and event-level rights
        ''' for the whole event, in that order. The event row itself is left in place.
        ''' </summary>
        Public Sub DeleteSchedulerEventAccessRights(aRndvSchEv As RndvSchEv)

            Dim lRelatedRndvSchEvIiAcList = Session.Context.RndvSchEvIiAc.Where(Function(x) x.EV = aRndvSchEv.EV).ToList
            Session.Context.RndvSchEvIiAc.RemoveRange(lRelatedRndvSchEvIiAcList)

            Dim lRelatedRndvSchEvIcAcList = Session.Context.RndvSchEvIcAc.Where(Function(x) x.EV = aRndvSchEv.EV).ToList
            Session.Context.RndvSchEvIcAc.RemoveRange(lRelatedRndvSchEvIcAcList)

            Dim lRelatedRndvSchEvAcList = Session.Context.RndvSchEvAc.Where(Function(x) x.EV = aRndvSchEv.EV).ToList
            Session.Context.RndvSchEvAc.RemoveRange(lRelatedRndvSchEvAcList)
        End Sub

    End Class
End Namespace
