' Keeps a task version's report links in the database in step with an edited list. Update compares
' the new and old lists, and only when they differ does Save pair each new entry with a matching
' old entry and look up its stored row. AddOrUpdate then inserts a row when none is found, or maps
' changes onto the existing one. Old entries still unpaired after that pass are marked deleted,
' audited and removed. GetReportsForTask reads the links back, joined with each report's
' descriptions.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.AopAttributes.Licenses
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Task

	Public Class TaskReports : Inherits SessionObject : Implements ITaskReports

		''' <summary>
		''' Initializes a new instance of the <see cref="TaskReports"/> class.
		''' </summary>
		''' <param name="aSession">The session.</param>
		Public Sub New(aSession As EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
			MyBase.New(aSession)
		End Sub

		Public Sub Update(newReports As List(Of TaskReportDTO), oldReports As List(Of TaskReportDTO), aParentID As Decimal?, aParentVersion As Decimal?) Implements ITaskReports.Update
			' When the comparer finds no difference between the two lists, nothing is looked up or
			' written.
			If CompareObjectsUtils.GetObjectComparer().Compare(newReports, oldReports).Differences.Any Then
				Save(newReports, oldReports, aParentID, aParentVersion)
			End If
		End Sub

		<IsLicensedForMethod()>
		Public Function GetReportsForTask(aTaskId As Decimal, aTaskVersion As Decimal) As IEnumerable(Of TaskReportDTO) Implements ITaskReports.GetReportsForTask
			' The join matches both report ID and report version, so the descriptions come from
			' the exact report version that the link points to.
			Return From tkRep In Session.Context.RndvTkRp _
				 Join rep In Session.Context.RndvRp _
					  On tkRep.RP Equals rep.RP And tkRep.RP_VERSION Equals rep.VERSION _
				 Where tkRep.TK = aTaskId And tkRep.VERSION = aTaskVersion _
				 Select New TaskReportDTO() With {.ID = tkRep.RP,
					 .Version = tkRep.RP_VERSION,
					 .Task = tkRep.TK,
					 .TaskVersion = tkRep.VERSION,
					 .Description = rep.DESCRIPTION,
					 .ShortDescription = rep.SHORT_DESC,
					 .ReportType = tkRep.RP_TP,
					 .Sequence = tkRep.SEQ,
					 .Visible = tkRep.VISIBLE}

		End Function

		Private Sub Save(newReports As List(Of TaskReportDTO), oldReports As List(Of TaskReportDTO), aParentId As Decimal?, aParentVersion As Decimal?)
			For Each newReportes In newReports
				' A pair needs all six fields equal. An entry whose sequence or type changed finds
				' no partner, so its old entry stays in the list and is deleted below.
				Dim oldReport As TaskReportDTO = (From rep In oldReports Where rep.Task = newReportes.Task AndAlso
																			  rep.TaskVersion = newReportes.TaskVersion AndAlso
																			  rep.Sequence = newReportes.Sequence AndAlso
																			  rep.ID = newReportes.ID AndAlso
																			  rep.Version = newReportes.Version AndAlso
																			  rep.ReportType = newReportes.ReportType).FirstOrDefault

				' The stored row is found by the parent ID and version passed in, not by the
				' entry's own task fields.
				Dim itemFromDb As RndvTkRp = Session.Context.RndvTkRp.FindFast(Session.Context, aParentId, aParentVersion, newReportes.ID, newReportes.Version, newReportes.ReportType, newReportes.Sequence)

				' Removing matched entries from oldReports changes the caller's list. Whatever
				' remains after the loop is treated as deleted.
				If oldReport IsNot Nothing Then oldReports.Remove(oldReport)

				AddOrUpdate(newReportes, oldReport, itemFromDb, aParentId, aParentVersion)
			Next

			For Each oldTaskReport In oldReports

				' Here the lookup uses the old entry's own task and task version.
				Dim itemFromDb As RndvTkRp = Session.Context.RndvTkRp.FindFast(Session.Context, oldTaskReport.Task, oldTaskReport.TaskVersion,
																				oldTaskReport.ID, oldTaskReport.Version, oldTaskReport.ReportType, oldTaskReport.Sequence)
				' WHAT is set before the audit call so that the audit description records a
				' deletion.
				itemFromDb.WHAT = What.RecordDeleted.ToString
				SetAuditWhatDescription(itemFromDb, itemFromDb.WHAT, Session, Nothing, New Dictionary(Of String, Object) From {{"SHORT_DESC", oldTaskReport.ShortDescription}})
				Session.Context.RndvTkRp.RemoveFast(Session.Context, itemFromDb)

			Next
		End Sub

		Private Sub AddOrUpdate(aNewTaskDetail As TaskReportDTO, aOldTaskDetail As TaskReportDTO, aItemFromDb As RndvTkRp,
								aParentId As Decimal?, aParentVersion As Decimal?)

			If aItemFromDb Is Nothing Then
				AddTaskReports(aNewTaskDetail, aParentId, aParentVersion)
			Else
				UpdateTaskReports(aNewTaskDetail, aOldTaskDetail, aItemFromDb)
			End If

		End Sub

		Private Sub UpdateTaskReports(aNewTaskReport As TaskReportDTO, aOldTaskReport As TaskReportDTO, aItemFromDb As RndvTkRp)
			' The row is remapped only when the comparer reports differences between the new entry
			' and its paired old entry.
			Dim differences As List(Of Difference) = CompareObjectsUtils.GetObjectComparer(GetType(TaskKeyDTO)).Compare(aNewTaskReport, aOldTaskReport).Differences
			If differences.Any Then
				CustomMapper.Map(aNewTaskReport, aItemFromDb)
			End If
		End Sub

		Private Sub AddTaskReports(aNewTaskDetail As TaskReportDTO, aParentId As Decimal?, aParentVersion As Decimal?)
			Dim trDetail As New Global.RnD.Model.EF.RndvTkRp
			CustomMapper.Map(aNewTaskDetail, trDetail)
			' The version comes from the parent after mapping, so it overrides any mapped value.
			' aParentVersion must have a value, or Value throws InvalidOperationException.
			trDetail.VERSION = aParentVersion.Value
			' The row is marked as inserted and audited with its short description before it is
			' added to the context.
			trDetail.WHAT = What.RecordInserted.ToString
			SetAuditWhatDescription(trDetail, trDetail.WHAT, Session, Nothing, New Dictionary(Of String, Object) From {
					{"SHORT_DESC", aNewTaskDetail.ShortDescription}})
			Session.Context.RndvTkRp.AddFast(Session.Context, trDetail)
		End Sub
	End Class

End Namespace
