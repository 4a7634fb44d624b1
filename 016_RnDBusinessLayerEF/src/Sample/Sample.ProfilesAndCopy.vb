' Adds two ISample operations to the partial Sample business object: bulk assignment of parameter
' profiles to samples, and copying a sample. Assignment groups the incoming entries by sample and
' looks up each sample. It turns the entries into ParameterGroupStub objects, fills in a default
' log-history flag, saves them through ParameterGroups and collects the returned DTOs. Copy loads
' the sample without change tracking and passes it to CopyInternal.
Imports System.ComponentModel
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity.Core
Imports RnD.BusinessLayer.EF.Common

Namespace Sample
	Partial Public Class Sample
		Inherits BusinessObject
		Implements ISample

#Region "Parameter Group"

		''' <summary>
		''' Assign parameter profiles several samples by bulk assignment
		''' </summary>
		''' <param name="aMixedParameterGroup">nested list of samples and parameter profiles</param>
		Friend Function AssignParameterProfiles(aMixedParameterGroup As IEnumerable(Of MixedParameterGroupDTO)) As IEnumerable(Of ParameterGroupFullDTO) Implements ISample.AssignParameterProfiles
			Log.InfoFormat("Assignment for parameter profiles.")
			' Entries are ordered by Position and grouped by their Sample id, so each pass of the
			' loop below handles one sample; for example, entries for samples 5, 5 and 7 give two
			' groups.
			Dim lParameterGroup = (From lMix In aMixedParameterGroup Order By lMix.Position
														Group By lMix.Sample Into x = Group).Select(Function(a) a.x).ToList

			Log.InfoFormat("Found '{0}' different parameter profiles.", lParameterGroup.Count)
			Dim lParameterGroupDto As New List(Of ParameterGroupFullDTO)
			For Each lMix As IEnumerable(Of MixedParameterGroupDTO) In lParameterGroup
				Dim lFirstMix = lMix.First
				Log.InfoFormat("Assigning items to sample '{0}'", lFirstMix.Sample)
				' The sample id comes from the group's first entry, which every entry in the group
				' shares; if the sample is missing, the whole call stops with a translated
				' BusinessException.
				Dim lSample As SampleSequenceRecord = Session.Context.RndvSc.FindFast(Session.Context, lFirstMix.Sample)
				If lSample Is Nothing Then
					Log.ErrorFormat("Sample with Id '{0}' was not found!", lFirstMix.Sample)
					Throw New BusinessException(String.Format(GetTranslatedException("SampleNotFound")))
				End If
				' Entries that GetParameterGroupStub maps to Nothing are dropped before
				' saving.
				Dim lParameterGroupStubs =
					(From aX In aMixedParameterGroup Order By aX.Position Select ParameterGroups.GetParameterGroupStub(lSample, aX)).Where(Function(x) x IsNot Nothing).ToList

				If lParameterGroupStubs.LongCount > 0 Then
					Dim lPpObjects = From lPpObject In Session.Context.RndvObjects Where lPpObject.DESCRIPTION = "Parameter Profile"
					' The default comes from the first object described as "Parameter Profile";
					' only stubs left at NullableBool.Undefined take it.
					Dim lLogHistory = lPpObjects.Select(Function(lPpObject) lPpObject.LOG_HS).FirstOrDefault

					For Each lParameterGroupStub As ParameterGroupStub In lParameterGroupStubs
						If lParameterGroupStub.LogHistory = NullableBool.Undefined Then
							lParameterGroupStub.LogHistory = lLogHistory
						End If
					Next
				End If


				Log.InfoFormat("Beginning save for Parameter Group.")
				Dim lResult = ParameterGroups.Save(lParameterGroupStubs)
				Log.InfoFormat("Save Parameter Group operation succeeded.")
				' Any unsaved item becomes one AggregateException carrying each item's
				' BusinessException; groups handled in earlier passes have already gone through
				' Save by the time it is thrown.
				If lResult.UnsavedItems.Any Then
					Throw New AggregateException(lResult.UnsavedItems.Select(Function(x) x.ErrorContainer.BusinessException).ToList)
				End If

				lParameterGroupDto.AddRange(lResult.Results)
				' A sample with no sampling date gets the current client-time-zone time and the
				' Create marker in WHAT, while an existing date is left unchanged.
				If Not lSample.SAMPLING_DATE.HasValue Then
					lSample.SAMPLING_DATE = TimeZone.ClientTimeZoneNow()
					lSample.WHAT = What.Create.GetDescription
				End If
			Next lMix

			Return lParameterGroupDto
		End Function

#End Region

#Region "Copy Sample"

		Friend Function Copy(aSample As Decimal?) As SampleFullDTO Implements ISample.Copy
			' aSample.Value throws InvalidOperationException when aSample is Nothing, and
			' AsNoTracking loads the record without the context tracking it.
			Dim lSampleValue As SampleSequenceRecord = (From lSample In Session.Context.RndvSc.AsNoTracking Where lSample.SC = aSample.Value).FirstOrDefault
			If lSampleValue Is Nothing Then
				Throw New BusinessException(GetTranslatedException("SampleNotFound"))
			End If

			Log.InfoFormat("Copy sample with sample ID: {0}", aSample)
			Return CopyInternal(lSampleValue)
		End Function

#End Region

	End Class
End Namespace
