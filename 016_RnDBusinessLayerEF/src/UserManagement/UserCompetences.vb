Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace UserManagement
	''' <summary>
	''' Class implementing IUserCompetences
	''' </summary>
	Public Class UserCompetences
		Inherits SessionObject
		Implements IUserCompetences

		Public Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
			MyBase.New(aSession)
		End Sub

		Friend Function GetHeaders(aUserId As Decimal?) As IEnumerable(Of CompetenceFullDTO) Implements IUserCompetences.GetHeaders
			'Here we do not map entity to DTO with AutoMapper,
			'but we fill in DTO using some fields of the entitty.
			'In this case calling AutoMapper will cause error 
			'in its mapping customization ("constant expression accessing a local variable").
			'Constant "local variable" is aUseId whose value is passed as parameter

			Dim Result As New List(Of CompetenceFullDTO)

			'--- 1. Get the user-competence associations of the given user
			Dim User_Comptences = (From lUsCm In Session.Context.RndvUsCm
								   Where lUsCm.US = aUserId).ToList()

			' Each link costs one competence query plus the certification queries, so the query
			' count grows with the user's competences.
			For Each lUserCompetence In User_Comptences
				Dim Competence As New CompetenceFullDTO

				'---- 2. Get the competences, associated whith the given user
				' Here we transform the i-th object of the list Competences
				' (result of the linq-to-sql query "From") into 
				' the i-th object of the list Result
				Dim lCompetence = (From lCm In Session.Context.RndvCm
								   Where lCm.CM = lUserCompetence.CM).FirstOrDefault

				'Map manually
				CustomMapper.Map(lCompetence, Competence)
				Competence.Certification = GetCompetenceCertification(aUserId, lCompetence.CM)
				' From lCompetence (an entityframework object) to Competence, which is a CompetenceFullDTO object

				Result.Add(Competence)
			Next

			'----3 - Sort result
			Result = Result.OrderBy(Function(x) x.Description).ToList()

			' The result is an in-memory list, so later LINQ operators on it do not reach the
			' database.
			Return Result.AsQueryable
		End Function

		''' <summary>
		''' Gets all the users associated to the given competence
		''' </summary>
		''' <param name="aCompetenceId"></param>
		''' <returns></returns>		
		Friend Function GetUsersPerCompetence(aCompetenceId As Decimal?) As List(Of Decimal) Implements IUserCompetences.GetUsersPerCompetence
			'-- 1. First get the sources
			Dim lUsersDb = (From lUsCm In Session.Context.RndvUsCm
							Where lUsCm.CM = aCompetenceId).
						Select(Function(lUsCm) lUsCm.US).
						ToList()
			Return lUsersDb
		End Function

		Friend Sub UpdateCompetencesOfUser(aNewCompetences As List(Of CompetenceHeaderDTO), aOldCompetences As List(Of CompetenceHeaderDTO), aParentId As Decimal?)

			Dim Result As Boolean
			Dim lAuthorizationService As Authorize.IAuthorization

			lAuthorizationService = New Authorization.Authorized(Session)

			Result = lAuthorizationService.CheckAuthorization(
																			   FunctionalAccessRights.APPLIC.ADMIN_AREA_AUTH_COMPSMGT_REP,
																			   FunctionalAccessRights.FEATURE.ADMIN_AREA_AUTH_COMPSMGT_REP_EVIS_AUTH_COMP,
																			   FunctionalAccessRights.TOPIC.ADMIN_AREA_AUTH_COMPSMGT_REP_AUTH_COMP)


			' When authorization fails, nothing is added, updated or removed, and no error is
			' raised.
			If Result Then
				For Each lNewCompetence In aNewCompetences
					' The matched old entry is removed from the caller's own list. Whatever is
					' left after the loop is treated as a link to delete, so that list is changed
					' by this call.
					Dim lOldCompetence = aOldCompetences.FirstOrDefault(Function(o) o.ID = lNewCompetence.ID)
					If lOldCompetence IsNot Nothing Then
						aOldCompetences.Remove(lOldCompetence)
					End If

					'If a competence with same ID already exists for the user, we do not add it
					Dim lItem = (From lUsCm In Session.Context.RndvUsCm
								 Where lUsCm.US = aParentId AndAlso lUsCm.CM = lNewCompetence.ID).
								 FirstOrDefault

					' lItem is this user's existing link for the competence. Nothing means insert,
					' otherwise compare and maybe update.
					AddOrUpdate(lNewCompetence, lOldCompetence, lItem, aParentId)
				Next

				If aOldCompetences.Any Then
					' Old competences that are absent from the new list are unlinked from the
					' user.
					Remove(aOldCompetences, aParentId)
				End If
			End If


		End Sub


		''' <summary>
		''' Gets the certification of the given competence
		''' of the given user
		''' </summary>
		''' <param name="aCompetenceId"></param>
		''' <param name="aUserId"></param>
		''' <returns></returns>
		''' <remarks>There are 5 possibilities
		''' 1. Competence does not have a required rating: certification is true
		''' 2. Competence has a required rating and user has not apraisals: certification is false
		''' 3. Competence has more than one required rating and user has not apraisals for some of
		'''    them: certification is false
		''' 4. Competence has more than one required ratings and user has at most one rating
		'''     per required rating and all such ratings have 2=unacceptable value
		''' 5. At least one competence's required rating is not rated by the given user of at least one its certifiation levels,
		'''    which are all acceptable.
		''' </remarks>
		Friend Function GetCompetenceCertification(aUserId As Decimal?, aCompetenceId As Decimal) As NullableBool

			Dim lCm = (From lItem In Session.Context.RndvCmRt
					   Where lItem.CM = aCompetenceId).Select(Function(lItem) lItem.RT).ToList

			Dim lIi As List(Of RndvRqIi)
			Dim lTrainees As List(Of RndvRqIi)
			Dim lApp As List(Of RequestRecord)


			' A competence with no rows in RndvCmRt counts as certified, without looking at any
			' training.
			If lCm Is Nothing Or lCm.Count = 0 Then
				' If there are no requirements for the competences
				Return NullableBool.True
			Else
				' II_SHORT_DESC must match this text exactly, and IIVALUEF holds the competence id
				' here.
				lIi = (From lItem In Session.Context.RndvRqIi
					   Where lItem.II_SHORT_DESC = "TR Competence" AndAlso
							 lItem.IIVALUEF = aCompetenceId).ToList

				If lIi Is Nothing Or lIi.Count = 0 Then
					' If there are no trainings associated to the given competence
					Return NullableBool.False
				Else
					' The same table is queried again. This time IIVALUEF holds the user id.
					lTrainees = (From lItem In Session.Context.RndvRqIi
								 Where lItem.II_SHORT_DESC = "TR Trainee" AndAlso
									lItem.IIVALUEF = aUserId).ToList

					If lTrainees.Count = 0 Then
						Return NullableBool.False
					Else
						' Keep only trainee rows whose RQ also has a "TR Competence" item for this
						' competence, so the user's trainings for other competences are ignored.
						lTrainees = lTrainees.Where(Function(trainee) lIi.Any(Function(competence) trainee.RQ = competence.RQ)).ToList

						lApp = New List(Of RequestRecord)
						For Each lTrainee In lTrainees
							' A request counts only if its RT is one of the competence's required
							' rating types in lCm. Only the first match per RQ is used.
							Dim lItem = (From lRq In Session.Context.RndvRq
										 Where lRq.RQ = lTrainee.RQ AndAlso lCm.Any(Function(x) x = lRq.RT)).FirstOrDefault
							If lItem IsNot Nothing Then
								' Requests with SS 1000032 never reach the grouping below, so they
								' cannot pass a required rating.
								If lItem.SS <> 1000032 Then	 ' Not ''NO
									lApp.Add(lItem)
								End If
							End If
						Next

						' Each pass takes every request sharing the RT of the first remaining one,
						' drops them from lApp, and fails unless at least one has SS 1000029. For
						' example, RTs {5, 5, 7} where one RT 5 request has 1000029 and the RT 7
						' request does not: the first pass continues, the second returns False. If
						' every pass succeeds, the result is True.
						For Each lRt In lCm
							If Not (From lItem In lApp Where lItem.RT = lRt).Any Then
								Return NullableBool.False
							End If
						Next
						While lApp.Count > 0
							' Now I take and remove all ratings of the same required rating
							Dim lAppB = (From lItem In lApp Where lItem.RT = lApp(0).RT).ToList
							lApp.RemoveAll(Function(x) lAppB.Contains(x))

							' Now, among the elements of lAppB, if there is no best one (1000029), I return NO
							If Not lAppB.Any(Function(x) x.SS = 1000029) Then
								Return NullableBool.False
								'' Else I do nothing, I repeat the cycle, 
								'' if ther are other ratings to check
							End If
						End While
						Return NullableBool.True
					End If
				End If
			End If
		End Function


		''' <summary>
		''' Add new mapping  between employee and competences
		''' Update existing mapping  between employee and competences
		''' </summary>
		''' <param name="aNewCompetence"></param>
		''' <param name="aParentId"></param>
		Private Sub AddOrUpdate(aNewCompetence As CompetenceHeaderDTO, aOldCompetence As CompetenceHeaderDTO, alItemFromDb As RndvUsCm, aParentId As Decimal?)
			If alItemFromDb Is Nothing Then ''NO such competence is already mapped to the other selected employees
				AddUserCompetence(aNewCompetence, aParentId)
			Else
				UpdateUserCompetence(aNewCompetence, aOldCompetence, alItemFromDb)
			End If

		End Sub

		''' <summary>
		''' Adds new item to the table RndVusCm
		''' </summary>
		''' <param name="aNewCompetence"></param>
		''' <param name="aParentId"></param>
		Private Sub AddUserCompetence(aNewCompetence As CompetenceHeaderDTO, aParentId As Decimal?)

			'Log Audit data
			Dim lItemToSaveDb = New RndvUsCm With
				{.US = Convert.ToDecimal(aParentId, Globalization.CultureInfo.InvariantCulture),
				 .CM = Convert.ToDecimal(aNewCompetence.ID, Globalization.CultureInfo.InvariantCulture)
				}

			Dim lOwner As RndvUs = Session.Context.RndvUs.FindFast(Session.Context, aParentId)
			Dim lItem As RndvCm = Session.Context.RndvCm.FindFast(Session.Context, aNewCompetence.ID)


			lItemToSaveDb.RndvUs = lOwner
			lItemToSaveDb.RndvCm = lItem
			' WHAT carries the audit action recorded with this row.
			lItemToSaveDb.WHAT = What.USERCOMP_INSERTED.ToString
			Session.Context.RndvUsCm.AddFast(Session.Context, lItemToSaveDb)

		End Sub

		''' <summary>
		''' Updates used competence
		''' </summary>
		''' <param name="aNewCompetence"></param>
		''' <param name="aItemFormDb"></param>
		Private Sub UpdateUserCompetence(aNewCompetence As CompetenceHeaderDTO, aOldCompetence As CompetenceHeaderDTO, aItemFormDb As RndvUsCm)

			' The comparison runs against the caller's old DTO when one is given, otherwise
			' against a DTO mapped from the stored row.
			Dim lComparator = CompareObjectsUtils.GetObjectComparer(GetType(CompetenceHeaderDTO))

			Dim lOldDbHeaderDTO = New CompetenceHeaderDTO
			If aOldCompetence IsNot Nothing Then
				lOldDbHeaderDTO = aOldCompetence
			Else
				CustomMapper.Map(aItemFormDb, lOldDbHeaderDTO) 'Creates DTO out of Entity.
			End If

			Dim lComparison = lComparator.Compare(aNewCompetence, lOldDbHeaderDTO)

			' With no differences, the row is left as it is and gets no USERCOMP_UPDATE tag.
			If lComparison.Differences.Any Then
				'Log Audit data				
				Dim lOldDbItemFullDto As New CompetenceFullDTO
				CustomMapper.Map(aItemFormDb, lOldDbItemFullDto)

				Dim lItemToSaveDb = aItemFormDb
				Dim lOwner As RndvUs = Session.Context.RndvUs.FindFast(Session.Context, aItemFormDb.US)
				Dim lItem As RndvCm = Session.Context.RndvCm.FindFast(Session.Context, aNewCompetence.ID)

				lItemToSaveDb.RndvUs = lOwner
				lItemToSaveDb.RndvCm = lItem
				lItemToSaveDb.WHAT = What.USERCOMP_UPDATE.ToString
				Session.Context.Entry(aItemFormDb).CurrentValues.SetValues(aItemFormDb)
			End If
		End Sub

		Private Sub Remove(aOldCompetences As List(Of CompetenceHeaderDTO), aParentId As Decimal?)

			For Each lCompetence In aOldCompetences
				Dim lItemDb = (From lUsCm In Session.Context.RndvUsCm
							   Where lUsCm.US = aParentId AndAlso lUsCm.CM = lCompetence.ID).FirstOrDefault
				Dim lOwner As RndvUs = Session.Context.RndvUs.FindFast(Session.Context, aParentId)
				Dim lItem As RndvCm = Session.Context.RndvCm.FindFast(Session.Context, lCompetence.ID)
				lItemDb.RndvUs = lOwner
				lItemDb.RndvCm = lItem
				lItemDb.WHAT = What.USERCOMP_DELETED.ToString

				' The audit description is built before RemoveFast, while the row still gives US
				' and CM to look up the username and competence short description.
				SetAuditWhatDescription(lItemDb, lItemDb.WHAT, Session, Nothing, GetDescription(lItemDb.US, lItemDb.CM))
				Session.Context.RndvUsCm.RemoveFast(Session.Context, lItemDb)
			Next
		End Sub

		Private Function GetDescription(aUs As Decimal, aCm As Decimal) As Dictionary(Of String, Object)
			Dim lDescription = New Dictionary(Of String, Object)
			lDescription.Add("USERNAME", Session.Context.RndvUs.FindFast(Session.Context, aUs).USERNAME)
			lDescription.Add("CM_SHORT_DESC", Session.Context.RndvCm.FindFast(Session.Context, aCm).SHORT_DESC)
			Return lDescription
		End Function


	End Class
End Namespace
