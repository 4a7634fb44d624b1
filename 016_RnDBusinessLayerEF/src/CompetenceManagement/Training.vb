' Plans, schedules and expires competence trainings. Each training is a request whose "TR Training
' Details" info card stores the trainee and the linked competence, each as text and as a numeric
' id. PlanTrainingForUsers and ReplanTraining both build requests through CreateTraining.
' PostExpirationDateSet writes the expiration and execution dates and schedules a replan timed
' event and an expiry timed event. Info profile and info field ids are resolved from configured
' attribute values on every call, so each value must map to exactly one id. All queries and edits
' go through the shared Session context.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Common.LifeCycle
Imports RnD.BusinessLayer.EF.Competence
Imports RnD.BusinessLayer.EF.InfoProfile
Imports RnD.BusinessLayer.EF.Request
Imports RnD.BusinessLayer.EF.UserManagement
Imports RnD.BusinessLayer.EF.TimedEvents
Imports RnD.BusinessLayer.Interfaces.CompetenceManagement
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports System.Globalization
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.Messages
Imports LorriVio.Logger

Namespace CompetenceManagement
	Public Class Training
		Inherits BusinessObject
		Implements ITraining

#Region "Constants"

		''' <summary>
		''' Shared logger for the class. PlanTrainingForUsers writes its per-template and per-user
		''' failures here instead of rethrowing them.
		''' </summary>
		Private Shared Log As ILog = LogManager.GetLogger(GetType(Training))

#End Region

#Region "Properties"

		''' <summary>
		''' Backing field for TimeZone. It stays Nothing until the property first needs client time.
		''' </summary>
		Private mTimeZone As Timezone.TimeZone
		''' <summary>
		''' Built lazily from the Session and then reused for this object's lifetime, so calls that
		''' never read client time never create one.
		''' </summary>
		Private ReadOnly Property TimeZone As Timezone.TimeZone
			Get
				If mTimeZone Is Nothing Then
					mTimeZone = New Timezone.TimeZone(Session)
				End If
				Return mTimeZone
			End Get
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Friend, so instances are made inside the business layer with the session whose context
		''' every query and edit below uses.
		''' </summary>
		Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' For each training template linked to the competence, creates a training request for
		''' every holder of the competence who lacks one. A user counts as covered for a template
		''' when an existing "TR" request of that template has this competence id in its
		''' linked-competence field and the user id in its trainee field. A failure for one user is
		''' logged and the next user is tried. A failure for a whole template is logged and the next
		''' template is tried.
		''' </summary>
		Public Sub PlanTrainingForUsers(aCompetenceId As Decimal) Implements ITraining.PlanTrainingForUsers

			Dim lTrainingTemplates = GetTrainingTemplates(aCompetenceId)

			Dim lUsersPerCompetence = GetusersPerCompetence(aCompetenceId)
			' With no holders, nothing else is resolved, so missing configuration raises no error
			' in that case.
			If lUsersPerCompetence.Count > 0 Then

				For Each lRequestTemplateId In lTrainingTemplates
					Try
						' These lookups sit inside the Try, so an unconfigured attribute value
						' logs its BusinessException and skips only this template. They repeat for
						' each template.
						Dim lTraineeInfoField = GetInfoFieldConfig("TR Trainee")
						Dim lCompetenceInfoField = GetInfoFieldConfig("TR Linked Competence")
						Dim lPlannedDateInfoField = GetInfoFieldConfig("TR Planned Date")
						Dim lDueDateInfoField = GetInfoFieldConfig("TR Due Date")
						Dim lTrainingInfoProfile = GetTrainingInfoProfile()
						Dim lTrainings = GetTrainings(lRequestTemplateId)
						' Deferred query of the trainee ids, as Double? values, already trained
						' for this template and competence. The Contains below evaluates it for
						' each user.
						Dim lTrainingDetails = GetTrainingDetails(lTrainings, lTraineeInfoField, lTrainingInfoProfile, lCompetenceInfoField, aCompetenceId)

						For Each lUser In lUsersPerCompetence
							If Not lTrainingDetails.Contains(lUser) Then
								Try
									CreateTraining(lRequestTemplateId, lUser, lTraineeInfoField, lTrainingInfoProfile, lCompetenceInfoField, aCompetenceId, lPlannedDateInfoField, lDueDateInfoField)
								Catch ex As Exception
									Log.ErrorFormat("Unable to Create a request with RT id {0} for user {1}. Error message: {2}.", lRequestTemplateId, lUser, ex.ToString)
								End Try
							End If
						Next
					Catch ex As Exception
						Log.ErrorFormat(ex.ToString)
					End Try
				Next
			End If
		End Sub

		''' <summary>
		''' Stamps the expiration and execution dates and schedules two timed events. This happens
		''' only if the request's competence is linked to its template, the trainee still holds the
		''' competence, and the link's validity days are nonzero. Returns the event ids keyed
		''' "ReplanEventId" and "ExpireEventId", which can later be passed to DeletePlannedEvent. If
		''' any check fails, the list is empty.
		''' </summary>
		Public Function PostExpirationDateSet(aTrainingRqId As Decimal) As List(Of CustomKeyValuePair(Of String, Decimal)) Implements ITraining.PostExpirationDateSet

			Dim lTrainingRq = Session.Context.RndvRq.FindFast(Session.Context, aTrainingRqId)

			Dim lResults As New List(Of CustomKeyValuePair(Of String, Decimal))
			Dim lTrainingInfoProfile = GetTrainingInfoProfile()
			Dim lCompetenceInfoField = GetInfoFieldConfig("TR Linked Competence")

			Dim lTrainingCompetenceQuery = (From lCompetence In Session.Context.RndvRqIi
											Where lCompetence.IC = lTrainingInfoProfile AndAlso
											lCompetence.RQ = lTrainingRq.RQ AndAlso
											lCompetence.II = lCompetenceInfoField)

			' A request without a linked-competence row in the training card gets no dates and no
			' events.
			If lTrainingCompetenceQuery.Select(Function(lCompetence) lCompetence.IIVALUEF).Any Then
				Dim lTrainingCompetenceId = (From lCompetence In Session.Context.RndvRqIi
											 Where lCompetence.IC = lTrainingInfoProfile AndAlso
											 lCompetence.RQ = lTrainingRq.RQ AndAlso
											 lCompetence.II = lCompetenceInfoField).Select(Function(lCompetence) lCompetence.IIVALUEF).First

				' This only tests that a competence–template link row exists. The REPLAN value
				' itself is not examined here.
				Dim lCmRtReplanQuery = (From lCmRt In Session.Context.RndvCmRt
										Where lCmRt.CM = lTrainingCompetenceId AndAlso
										lCmRt.RT = lTrainingRq.RT).Select(Function(lCmRt) lCmRt.REPLAN).Any

				If lCmRtReplanQuery Then
					' Only the trainee of this training passes this check, and only while holding
					' the competence.
					Dim lUsCmReplanQuery = TraineeHoldsCompetence(lTrainingRq.RQ, lTrainingInfoProfile, Convert.ToDecimal(lTrainingCompetenceId, CultureInfo.InvariantCulture))

					If lUsCmReplanQuery Then
						Dim lCmRtValidity = (From lCmRt In Session.Context.RndvCmRt
											 Where lCmRt.CM = lTrainingCompetenceId AndAlso
											 lCmRt.RT = lTrainingRq.RT).Select(Function(lCmRt) lCmRt).First

						' Zero validity days means nothing is written and no event is scheduled.
						' The method then returns the empty list.
						If lCmRtValidity.VALID_IN_DAYS <> Decimal.Zero Then

							Dim lTrainingRequest = New Request.Request(Session).GetFull(aTrainingRqId)
							Dim lExpirationDateInfoField = GetInfoFieldConfig("TR Expiration Date")
							Dim lExpirationDateRqIi = lTrainingRequest.InfoCards.SelectMany(Function(lIc) lIc.InfoFields, Function(lIc, lIf) New With {lIc, lIf}).
											  Where(Function(a) (a.lIc.ID = lTrainingInfoProfile) AndAlso
													(a.lIf.ID = lExpirationDateInfoField)).Select(Function(a) a.lIf).First
							Dim lDescendingRqI = FindFast(Session.Context.RndvRqIi, Session.Context, aTrainingRqId, lExpirationDateRqIi.InfoCard, lExpirationDateRqIi.InfoCardNodeNumber, lExpirationDateRqIi.ID, lExpirationDateRqIi.InfoFieldNodeNumber)

							' The expiration date is client now plus VALID_IN_DAYS, truncated to
							' the date part and stored as invariant-culture text. For example, 365
							' gives midnight 365 days ahead.
							Dim lClientTimeZoneExpirationDate As DateTimeOffset = TimeZone.ClientTimeZoneNow()
							lClientTimeZoneExpirationDate = lClientTimeZoneExpirationDate.AddDays(lCmRtValidity.VALID_IN_DAYS)
							lDescendingRqI.IIVALUE = lClientTimeZoneExpirationDate.Date.ToString(CultureInfo.InvariantCulture)

							Dim lExecutionDateInfoField = GetInfoFieldConfig("TR Execution Date")
							Dim lExecutionDateRqIi = lTrainingRequest.InfoCards.SelectMany(Function(lIc) lIc.InfoFields, Function(lIc, lIf) New With {lIc, lIf}).
											  Where(Function(a) (a.lIc.ID = lTrainingInfoProfile) AndAlso
													(a.lIf.ID = lExecutionDateInfoField)).Select(Function(a) a.lIf).First
							lDescendingRqI = FindFast(Session.Context.RndvRqIi, Session.Context, aTrainingRqId, lExecutionDateRqIi.InfoCard, lExecutionDateRqIi.InfoCardNodeNumber, lExecutionDateRqIi.ID, lExecutionDateRqIi.InfoFieldNodeNumber)
							' The execution date is today's date in the client time zone. The
							' variable is reused only as a holder.
							lClientTimeZoneExpirationDate = TimeZone.ClientTimeZoneNow()
							lDescendingRqI.IIVALUE = lClientTimeZoneExpirationDate.Date.ToString(CultureInfo.InvariantCulture)

							' Raise a Timed Event for Replan when the training expires.
							Dim lTimedEvent = New TimedEvent(Session)
							' The replan event fires REPLAN days before expiry. For example,
							' VALID_IN_DAYS 365 and REPLAN 30 give an execution time 335 days
							' after client now. Both events carry the request id under
							' "TrainingId".
							Dim lEventId = lTimedEvent.Create(New TimedEventData With {.ClientId = Session.User.DatabaseUser,
																					 .CreatedOn = TimeZone.ClientTimeZoneNow,
																					 .EventDetails = New List(Of CustomKeyValuePair(Of String, Object)) From {New CustomKeyValuePair(Of String, Object)("TrainingId", lTrainingRq.RQ)},
																					 .EventType = EventType.ReplanTraining,
																					 .EvSeq = SequenceGenerator.GetSequence(Of RndvEvTimed),
																					 .ExecuteAt = TimeZone.ClientTimeZoneNow.AddDays(lCmRtValidity.VALID_IN_DAYS).AddDays(-lCmRtValidity.REPLAN),
																					 .ObjectId = lTrainingRq.RQ,
																					 .ObjectIds = lTrainingRq.GetPrimaryKey,
																					 .ObjectLifeCycle = lTrainingRq.LC,
																					 .ObjectLifeCycleVersion = lTrainingRq.LC_VERSION,
																					 .ObjectStatus = lTrainingRq.SS,
																					 .ObjectType = ObjectType.Request,
																					 .UserId = Session.User.UserId}, True)
							lResults.Add(New CustomKeyValuePair(Of String, Decimal)("ReplanEventId", lEventId))

							' The expiry event fires VALID_IN_DAYS after client now, keeping the
							' time of day. The stored expiration date, by contrast, is truncated
							' to the date.
							lEventId = lTimedEvent.Create(New TimedEventData With {.ClientId = Session.User.DatabaseUser,
																					 .CreatedOn = TimeZone.ClientTimeZoneNow,
																					 .EventDetails = New List(Of CustomKeyValuePair(Of String, Object)) From {New CustomKeyValuePair(Of String, Object)("TrainingId", lTrainingRq.RQ)},
																					 .EventType = EventType.TrainingExpired,
																					 .EvSeq = SequenceGenerator.GetSequence(Of RndvEvTimed),
																					 .ExecuteAt = TimeZone.ClientTimeZoneNow.AddDays(lCmRtValidity.VALID_IN_DAYS),
																					 .ObjectId = lTrainingRq.RQ,
																					 .ObjectIds = lTrainingRq.GetPrimaryKey,
																					 .ObjectLifeCycle = lTrainingRq.LC,
																					 .ObjectLifeCycleVersion = lTrainingRq.LC_VERSION,
																					 .ObjectStatus = lTrainingRq.SS,
																					 .ObjectType = ObjectType.Request,
																					 .UserId = Session.User.UserId}, True)
							lResults.Add(New CustomKeyValuePair(Of String, Decimal)("ExpireEventId", lEventId))
						End If
					End If
				End If
			End If

			Return lResults
		End Function

		''' <summary>
		''' Creates a follow-up training for the same trainee, template and competence. It runs the
		''' same link and holding checks as PostExpirationDateSet but ignores validity days, and
		''' does nothing when a check fails.
		''' </summary>
		Public Sub ReplanTraining(aTrainingRqId As Decimal) Implements ITraining.ReplanTraining

			Dim lTrainingRq = Session.Context.RndvRq.FindFast(Session.Context, aTrainingRqId)
			Dim lTrainingInfoProfile = GetTrainingInfoProfile()
			Dim lCompetenceInfoField = GetInfoFieldConfig("TR Linked Competence")

			Dim lTrainingCompetenceQuery = (From lCompetence In Session.Context.RndvRqIi
											Where lCompetence.IC = lTrainingInfoProfile AndAlso
											lCompetence.RQ = lTrainingRq.RQ AndAlso
											lCompetence.II = lCompetenceInfoField)


			If lTrainingCompetenceQuery.Select(Function(lCompetence) lCompetence.IIVALUEF).Any Then
				Dim lTrainingCompetenceId = (From lCompetence In Session.Context.RndvRqIi
											 Where lCompetence.IC = lTrainingInfoProfile AndAlso
											 lCompetence.RQ = lTrainingRq.RQ AndAlso
											 lCompetence.II = lCompetenceInfoField).Select(Function(lCompetence) lCompetence.IIVALUEF).First

				Dim lCmRtReplanQuery = (From lCmRt In Session.Context.RndvCmRt
										Where lCmRt.CM = lTrainingCompetenceId AndAlso
										lCmRt.RT = lTrainingRq.RT).Select(Function(lCmRt) lCmRt.REPLAN).Any

				If lCmRtReplanQuery Then
					Dim lUsCmReplanQuery = TraineeHoldsCompetence(lTrainingRq.RQ, lTrainingInfoProfile, Convert.ToDecimal(lTrainingCompetenceId, CultureInfo.InvariantCulture))

					If lUsCmReplanQuery Then

						Dim lTrainingDueDateField = GetInfoFieldConfig("TR Due Date")
						Dim lPlannedDateInfoField = GetInfoFieldConfig("TR Planned Date")
						Dim lTraineeInfoField = GetInfoFieldConfig("TR Trainee")


						' The trainee id comes from the numeric value CreateTraining stored. First
						' throws when the card has no trainee row.
						Dim lUser = (From lTrainee In Session.Context.RndvRqIi
									 Where lTrainee.IC = lTrainingInfoProfile AndAlso
									 lTrainee.RQ = lTrainingRq.RQ AndAlso
									 lTrainee.II = lTraineeInfoField).Select(Function(lTrainee) lTrainee.IIVALUEF).First

						CreateTraining(lTrainingRq.RT, Convert.ToDecimal(lUser, CultureInfo.InvariantCulture), lTraineeInfoField, lTrainingInfoProfile, lCompetenceInfoField, Convert.ToDecimal(lTrainingCompetenceId, CultureInfo.InvariantCulture), lPlannedDateInfoField, lTrainingDueDateField)
					End If
				End If
			End If

		End Sub

		''' <summary>
		''' Loads the request in full form because the status modifier takes that object rather than
		''' an id. The target status is the literal 1000031.
		''' </summary>
		Public Sub ChangeStatusToExpired(aTrainingRqId As Decimal) Implements ITraining.ChangeStatusToExpired

			Dim lTrainingRq = New Request.Request(Session).GetFull(aTrainingRqId)
			Dim lStatusModifier As StatusModifier = New StatusModifier(Session)
			lStatusModifier.ModifyStatusWithAllTransitions(1000031D, lTrainingRq, False, True, Nothing)

		End Sub

		''' <summary>
		''' Removes one timed event by id, such as the ReplanEventId or ExpireEventId returned by
		''' PostExpirationDateSet.
		''' </summary>
		Public Sub DeletePlannedEvent(aEventId As Decimal) Implements ITraining.DeletePlannedEvent

			Dim lTimedEvent = New TimedEvent(Session)

			lTimedEvent.Delete(aEventId)
		End Sub

#End Region


#Region "Private Methods"

		''' <summary>
		''' Creates a request from the template and fills four training-card fields: trainee (user
		''' id plus contact full name), linked competence (id plus description), planned date and
		''' due date. GetTrainingDetails and TraineeHoldsCompetence later match on the numeric
		''' values, so both forms must be written. Each lookup uses First, so a field missing from
		''' the template's card throws. A missing competence–template link row also throws.
		''' </summary>
		Private Sub CreateTraining(aTrainingTemplateId As Decimal?,
								   aUser As Decimal,
								   aTraineeInfoFieldId As Decimal?,
								   aTrainingInfoProfileId As Decimal?,
								   aCompetenceInfoField As Decimal?,
								   aCompetenceId As Decimal,
								   aPlannedDate As Decimal?,
								   aDueDate As Decimal?)


			Dim lTrainingRequest = New Request.Request(Session).CreateRequest(aTrainingTemplateId, -1D, RqCreateSc.NormalCreation, Nothing, Nothing, Nothing, "")
			Dim lTraineeInfoField = lTrainingRequest.InfoCards.SelectMany(Function(lIc) lIc.InfoFields, Function(lIc, lIf) New With {lIc, lIf}).
									Where(Function(a) (a.lIc.ID = aTrainingInfoProfileId) AndAlso
									(a.lIf.ID = aTraineeInfoFieldId)).Select(Function(a) a.lIf).First

			' Each field is first located in the request's in-memory card model. Its row is then
			' fetched by request, card, card node, field and field node, so the value is edited on
			' that entity.
			Dim lTrainee = FindFast(Session.Context.RndvRqIi, Session.Context, lTrainingRequest.ID, lTraineeInfoField.InfoCard, lTraineeInfoField.InfoCardNodeNumber, lTraineeInfoField.ID, lTraineeInfoField.InfoFieldNodeNumber)
			lTrainee.IIVALUEF = Convert.ToDouble(aUser)

			Dim lTraineeName = New Contact(Session).GetContact(aUser)
			lTrainee.IIVALUE = lTraineeName.FullName


			Dim lLinkedCompetenceInfoField = lTrainingRequest.InfoCards.SelectMany(Function(lIc) lIc.InfoFields, Function(lIc, lIf) New With {lIc, lIf}).
									Where(Function(a) (a.lIc.ID = aTrainingInfoProfileId) AndAlso
									(a.lIf.ID = aCompetenceInfoField)).Select(Function(a) a.lIf).First

			Dim lCompetence = FindFast(Session.Context.RndvCm, Session.Context, aCompetenceId)
			Dim lLinkedCompetence = FindFast(Session.Context.RndvRqIi, Session.Context, lTrainingRequest.ID, lLinkedCompetenceInfoField.InfoCard, lLinkedCompetenceInfoField.InfoCardNodeNumber, lLinkedCompetenceInfoField.ID, lLinkedCompetenceInfoField.InfoFieldNodeNumber)
			lLinkedCompetence.IIVALUE = lCompetence.DESCRIPTION
			lLinkedCompetence.IIVALUEF = Convert.ToDouble(aCompetenceId)


			Dim lPlannedDateInfoField = lTrainingRequest.InfoCards.SelectMany(Function(lIc) lIc.InfoFields, Function(lIc, lIf) New With {lIc, lIf}).
									Where(Function(a) (a.lIc.ID = aTrainingInfoProfileId) AndAlso
									(a.lIf.ID = aPlannedDate)).Select(Function(a) a.lIf).First

			Dim lDescendingRqI As RndvRqIi

			lDescendingRqI = FindFast(Session.Context.RndvRqIi, Session.Context, lTrainingRequest.ID, lPlannedDateInfoField.InfoCard, lPlannedDateInfoField.InfoCardNodeNumber, lPlannedDateInfoField.ID, lPlannedDateInfoField.InfoFieldNodeNumber)

			' The planned date uses the server's local clock, not the client time zone that
			' PostExpirationDateSet uses.
			Dim lPlanDate As DateTime = Date.Now.Date
			lDescendingRqI.IIVALUE = lPlanDate.ToString(CultureInfo.InvariantCulture)

			' First throws when this competence is not linked to the template.
			Dim lCmRtValidity = (From lCmRt In Session.Context.RndvCmRt
								 Where lCmRt.CM = aCompetenceId AndAlso
								 lCmRt.RT = aTrainingTemplateId).Select(Function(lCmRt) lCmRt).First

			Dim lDueDateInfoField = lTrainingRequest.InfoCards.SelectMany(Function(lIc) lIc.InfoFields, Function(lIc, lIf) New With {lIc, lIf}).
									Where(Function(a) (a.lIc.ID = aTrainingInfoProfileId) AndAlso
									(a.lIf.ID = aDueDate)).Select(Function(a) a.lIf).First

			Dim lDueDateRqIi = FindFast(Session.Context.RndvRqIi, Session.Context, lTrainingRequest.ID, lDueDateInfoField.InfoCard, lDueDateInfoField.InfoCardNodeNumber, lDueDateInfoField.ID, lDueDateInfoField.InfoFieldNodeNumber)

			' The due date is server-local now plus the link's REPLAN days, keeping the time of
			' day. For example, REPLAN 30 puts it 30 days from this moment.
			CalculateDate(lDueDateRqIi, Date.Now, lCmRtValidity.REPLAN)

		End Sub

		''' <summary>
		''' Stores the shifted date as invariant-culture text. The Decimal day count is converted to
		''' Double, so fractional days shift the time as well.
		''' </summary>
		Private Sub CalculateDate(aDateToCalculate As RndvRqIi, aFromDate As Date, aDaysToAdd As Decimal)
			aDateToCalculate.IIVALUE = aFromDate.AddDays(aDaysToAdd).ToString(CultureInfo.InvariantCulture)
		End Sub

		''' <summary>
		''' Returns the ids of the template headers that CompetenceTrainingTemplates gives for the
		''' competence, in the order returned.
		''' </summary>
		Private Function GetTrainingTemplates(aCompetenceId As Decimal) As List(Of Decimal?)
			Dim lTemplates = New CompetenceTrainingTemplates(Session).GetHeaders(aCompetenceId)

			GetTrainingTemplates = (From lTemplate In lTemplates
									Select lTemplate.ID).ToList
		End Function

		''' <summary>
		''' Whether the trainee of the training request holds the competence.
		''' </summary>
		Private Function TraineeHoldsCompetence(aTrainingRq As Decimal, aTrainingInfoProfile As Decimal, aCompetenceId As Decimal) As Boolean
			' FirstOrDefault yields Nothing when the request has no trainee row. Convert.ToDecimal
			' turns that into 0, so the check then asks whether user id 0 holds the competence.
			Dim lTraineeIdField = GetInfoFieldConfig("TR Trainee")
			Dim lTraineeId = (From lTrainee In Session.Context.RndvRqIi
							  Where lTrainee.IC = aTrainingInfoProfile AndAlso
							  lTrainee.RQ = aTrainingRq AndAlso
							  lTrainee.II = lTraineeIdField).Select(Function(lTrainee) lTrainee.IIVALUEF).FirstOrDefault
			Return GetusersPerCompetence(aCompetenceId).Contains(Convert.ToDecimal(lTraineeId, CultureInfo.InvariantCulture))
		End Function

		''' <summary>
		''' Ids of the users holding the competence, taken from UserCompetences. Callers compare
		''' user ids against this list.
		''' </summary>
		Private Function GetusersPerCompetence(aCompetenceId As Decimal) As List(Of Decimal)
			GetusersPerCompetence = New UserCompetences(Session).GetUsersPerCompetence(aCompetenceId)
		End Function

		''' <summary>
		''' Maps an attribute value such as "TR Trainee" to its info field id. Exactly one distinct
		''' id must match. None or several raise a BusinessException with the translated message, so
		''' ambiguous configuration fails instead of picking one.
		''' </summary>
		Private Function GetInfoFieldConfig(aTrainingAttributeValue As String) As Decimal
			Dim lInfoField = (From lIe In Session.Context.RndvIpIeAu
							  Where lIe.VALUE = aTrainingAttributeValue).Select(Function(lIe) lIe.IE).Distinct

			If lInfoField.Count = 0 Or lInfoField.Count > 1 Then
				Throw New BusinessException(String.Format(GetTranslatedException("TrainingInfoFieldNotFound")))
			End If

			Return lInfoField.First
		End Function

		''' <summary>
		''' Applies the same exactly-one rule to the info profile whose attribute value is "TR
		''' Training Details".
		''' </summary>
		Private Function GetTrainingInfoProfile() As Decimal
			Dim lInfoProfile = (From lIp In Session.Context.RndvIpAu
								Where lIp.VALUE = "TR Training Details").Select(Function(lIp) lIp.IP).Distinct

			If lInfoProfile.Count = 0 Or lInfoProfile.Count > 1 Then
				Throw New BusinessException(String.Format(GetTranslatedException("TrianingInfoProfileNotFound")))
			End If

			Return lInfoProfile.First

		End Function

		''' <summary>
		''' Deferred query of the ids of requests of class "TR" made from the given template.
		''' Nothing runs until a caller enumerates or composes it.
		''' </summary>
		Private Function GetTrainings(aRequestTemplateId As Decimal?) As IQueryable(Of Decimal)
			GetTrainings = (From lRequest In Session.Context.RndvRq
							Where lRequest.RT_CL = "TR" AndAlso
							lRequest.RT = aRequestTemplateId
							Select lRequest.RQ)
		End Function

		''' <summary>
		''' Returns the stored trainee values on those trainings whose linked-competence field
		''' equals the competence id. Both steps stay deferred and compose into one query when
		''' enumerated. For example, if trainings 10 and 11 exist but only 10 links competence 5,
		''' only training 10's trainee value is returned.
		''' </summary>
		Private Function GetTrainingDetails(aTrainingId As IQueryable(Of Decimal),
											aTraineeInfoFieldId As Decimal?,
											aTrainingInfoProfileId As Decimal?,
											aCompetenceInfoField As Decimal?,
											aCompetenceId As Decimal) As IQueryable(Of Double?)
			Dim lTrainingRequestIds = (From lTraining In Session.Context.RndvRqIi
									   Where (aTrainingId.Contains(lTraining.RQ) AndAlso
									   lTraining.II = aCompetenceInfoField AndAlso
									   lTraining.IC = aTrainingInfoProfileId AndAlso
									   lTraining.IIVALUEF = CDbl(aCompetenceId))).
									   Select(Function(lTraining) lTraining.RQ)

			GetTrainingDetails = (From lTrainingPerUser In Session.Context.RndvRqIi
								  Where (lTrainingRequestIds.Contains(lTrainingPerUser.RQ) AndAlso
								  lTrainingPerUser.II = aTraineeInfoFieldId AndAlso
								  lTrainingPerUser.IC = aTrainingInfoProfileId)).
								  Select(Function(lTrainingPerUser) lTrainingPerUser.IIVALUEF)
		End Function

#End Region

	End Class
End Namespace
