' Provides business-layer operations on lifecycle definitions, with every query going through the
' session context passed to the constructor. GetHeader reads one lifecycle by id and version.
' GetFull builds on that header, adding transitions, the statuses they reference, the lifecycle
' types and the translations. MaintainRequestClassLifeCycles compares old and new request-class
' lists and removes or inserts lifecycle types for the differences. CreateLifeCycle builds a new,
' unsaved lifecycle prefilled from the default Request lifecycle.
Imports System.Transactions
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model.LifeCycle
Imports KellermanSoftware.CompareNetObjects


Namespace LifeCycle

	''' <summary>
	''' LifeCycle EF specific business layer class
	''' </summary>
	''' <remarks></remarks>
	Partial Public Class [LifeCycle]
		Inherits Base.BusinessObject
		Implements RnD.BusinessLayer.Interfaces.LifeCycle.ILifeCycle

		Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

		Public Function GetHeader(ByVal id As Decimal, ByVal version As Decimal) As LifeCycleDTO Implements RnD.BusinessLayer.Interfaces.LifeCycle.ILifeCycle.GetHeader

			Dim lLc = Session.Context.RndvLc.FirstOrDefault(Function(ix) ix.LC = id AndAlso ix.VERSION = version)

			Dim lRes As New LifeCycleDTO

			' When no row matches, an empty DTO is returned instead of Nothing, so callers always
			' receive an object.
			If lLc IsNot Nothing Then
				CustomMapper.Map(lLc, lRes)
			End If
			Return lRes

		End Function

		Friend Sub MaintainRequestClassLifeCycles(ByVal aOldItems As List(Of RequestClassDTO), ByVal aNewItems As List(Of RequestClassDTO)) Implements RnD.BusinessLayer.Interfaces.LifeCycle.ILifeCycle.MaintainRequestClassLifeCycles

			' was there a change of request class
			Dim objComparer = CompareObjectsUtils.GetObjectComparer(GetType(RequestClassDTO))
			' A whole-list comparison lets the method skip the per-item checks when nothing
			' changed.
			Dim lResult = objComparer.Compare(aOldItems, aNewItems)
			' No change at all
			If Not lResult.AreEqual Then

				' checking deletions
				For Each lOldRc In aOldItems
					' Items are matched with the DTO's = operator. SingleOrDefault throws if the
					' new list holds two items equal to the same old item.
					Dim lExists = (From rtcl In aNewItems Where rtcl = lOldRc).SingleOrDefault()
					If lExists Is Nothing Then
						' Removals are handled before insertions, so an item that is only in the
						' old list is removed before any new item is added.
						RemoveRequestClassLifeCycleType(lOldRc)
					End If
				Next


				' checking of insertions
				For Each lNewRc In aNewItems
					Dim lExists = (From rtcl In aOldItems Where rtcl = lNewRc).SingleOrDefault
					If lExists Is Nothing Then
						InsertRequestClassLifeCycleType(lNewRc)
					End If
				Next

			End If
		End Sub


		Public Function GetFull(ByVal aLifeCycleId As Decimal, ByVal aLifeCycleVersion As Decimal) As LifeCycleFullDTO Implements RnD.BusinessLayer.Interfaces.LifeCycle.ILifeCycle.GetFull
			' get lifecycle header

			Dim lRes As LifeCycleFullDTO = AutoMapper.Mapper.Map(Of LifeCycleDTO, LifeCycleFullDTO)(GetHeader(aLifeCycleId, aLifeCycleVersion))
            ' get the status transitions
            If lRes IsNot Nothing Then
                ' Transitions are loaded first because the set of status ids is derived from their
                ' endpoints.
                lRes.StatusTransitions = GetStatusTransitions(aLifeCycleId, aLifeCycleVersion).ToList
                ' Get statuses union based on transitions from and to
                Dim lStatusIds As New List(Of Decimal)
                For Each lItm In lRes.StatusTransitions
                    ' The Exists checks keep each id once. For example, transitions 1→2 and 2→3
                    ' give the ids [1, 2, 3].
                    If Not lStatusIds.Exists(Function(ix) ix = lItm.StatusFrom) Then lStatusIds.Add(lItm.StatusFrom)
                    If Not lStatusIds.Exists(Function(ix) ix = lItm.StatusTo) Then lStatusIds.Add(lItm.StatusTo)
                    FillStatusTransitionAuthorizations(lItm)
                Next
                ' In case header has no transitions - insert request class value to the start set
                ' In Control Statuses should be returned anyway even when no transitions are defined 
                For Each lSsVal In (From s In Session.Context.RndvLcSs Where s.LC = aLifeCycleId AndAlso s.VERSION = aLifeCycleVersion).Select(Function(x) x.SS)
                    If Not lStatusIds.Exists(Function(ix) ix = lSsVal) Then
                        lStatusIds.Add(lSsVal)
                    End If
                Next

                ' get the statuses
                lRes.Statuses = GetLifeCycleStatuses(aLifeCycleId, aLifeCycleVersion, lStatusIds)

                ' get the lifecycle types
                lRes.LifeCycleTypes = GetLifeCycleTypes(aLifeCycleId, aLifeCycleVersion)

                ' translations
                lRes.Translations = MultiLanguage.GetTranslations(lRes)
                lRes.LocalizableProperties = MultiLanguage.GetProperties(lRes)
            End If
            Return lRes
        End Function


        Public Function CreateLifeCycle() As LifeCycleFullDTO Implements RnD.BusinessLayer.Interfaces.LifeCycle.ILifeCycle.CreateLifeCycle

            Dim lRes As New LifeCycleFullDTO()
            Dim lRtc As New RndvLc


            ' The Request object row supplies the default lifecycle id and LOG_HS. The later
            ' queries and property assignments expect this row and the rows derived from it to
            ' exist.
            Dim lDefRq = (From lDef In Session.Context.RndvObjects Where lDef.OBJECT = RnD.Common.Enums.ObjectType.Request Select lDef).FirstOrDefault
            ' The first transition of the default lifecycle whose source is status 1000002D is
            ' used. Its target status becomes the new lifecycle's status.
            Dim lUnrestricted = (From lSs In Session.Context.RndvLcTr Where lSs.LC = lDefRq.DEF_LC AndAlso lSs.SS_FROM = 1000002D Select lSs).FirstOrDefault

            ' take default as a first unrestricted

            Dim lNxt = (From lFlags In Session.Context.RndvSs Where lFlags.SS = lUnrestricted.SS_TO Select lFlags).FirstOrDefault
            ' The active version of the default lifecycle supplies the linked version, description
            ' and name.
            Dim lDefLc = (From lLc In Session.Context.RndvLc Where lLc.LC = lDefRq.DEF_LC And lLc.ACTIVE = ThreeState.Yes Select lLc).FirstOrDefault

            ' ACTIVE and ALLOW_MODIFY are copied from the flags of the chosen target status.
            lRtc.ACTIVE = lNxt.ACTIVE
            lRtc.ALLOW_MODIFY = lNxt.ALLOW_MODIFY
            lRtc.LC_LC = lDefRq.DEF_LC
            lRtc.LC_LC_VERSION = lDefLc.VERSION
            lRtc.LC_LC_DESC = lDefLc.LC_DESC
            lRtc.LOG_HS = lDefRq.LOG_HS
            lRtc.SS = lUnrestricted.SS_TO
            lRtc.INHERIT_AU = ThreeState.Yes
            lRtc.IS_TEMPLATE = NullableBool.False
            ' A fresh id comes from the sequence and the version starts at 1. Nothing is written
            ' to the context here.
            lRtc.LC = SequenceGenerator.GetSequence(Of RndvLc)()
            lRtc.VERSION = 1


            CustomMapper.Map(lRtc, lRes)

            ' Set after mapping, so the default lifecycle's name overrides any value the mapper
            ' produced.
            lRes.LifeCycleDescription = lDefLc.NAME

            Return lRes
        End Function

    End Class


End Namespace
