' Finds sample records and builds sample views for the business layer. GetSample resolves one
' record by id in three stages: the context's Local set, then change tracker entries, then a
' database query that eager-loads the linked RndvAu rows. It throws a BusinessException when all
' three stages miss. GetHeader by id builds on GetSample, mapping the record into a SampleFullDTO
' and adding attributes, locations and user names. Each private ISample_ method forwards to its
' Friend counterpart.
Imports RnD
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Project
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Common.CustomMapper
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Common.LinqPredicateBuilder
Imports RnD.Model.EF
Imports System.Data.Entity
Imports System.Linq.Expressions

Namespace Sample
    Partial Public Class Sample
        Inherits BusinessObject
        Implements ISample

        Friend Function GetSample(ByVal aSampleId As Decimal?) As SampleSequenceRecord
            ' Local holds entities this context already tracks, so a hit returns that instance
            ' with any unsaved edits and skips the database.
            Dim lSample = Me.Session.Context.RndvSc.Local.
                SingleOrDefault(Function(x) x.SC = aSampleId)

            If lSample Is Nothing Then
                ' Change tracker entries also cover entities that Local leaves out, such as ones
                ' marked Deleted.
                lSample =
                    Me.Session.Context.
                        ChangeTracker.Entries(Of SampleSequenceRecord).
                        Where(Function(x) x.Entity.SC = aSampleId).
                        Select(Function(x) x.Entity).SingleOrDefault()
            End If

            If lSample Is Nothing Then
                ' Only reached when neither tracked lookup matched. If aSampleId is Nothing, the
                ' earlier comparisons fail and .Value throws here. The Include path is built from
                ' property names as "collection.navigation", so both levels load in one query.
                lSample = Me.
                    Session.Context.
                    RndvSc.
                    Include(String.Format("{0}.{1}",
                                          Utils.GetPropertyName(Of SampleSequenceRecord, ICollection(Of RndvScAu))(Function(x) x.RndvScAu),
                                          Utils.GetPropertyName(Of RndvScAu, RndvAu)(Function(x) x.RndvAu))).
                    SingleOrDefault(Function(x) x.SC = aSampleId.Value)
            End If

            ' A missing sample becomes a translated business error rather than a null return.
            If lSample Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SampleNotFound"))
            End If


            Return lSample
        End Function

        Private Function ISample_GetSample(ByVal aSampleId As Decimal?) As SampleSequenceRecord Implements ISample.GetSample
            Return GetSample(aSampleId)
        End Function
        Friend Function GetSamplesForPlateAssignment(ByVal aSampleIds As List(Of Decimal)) As List(Of SampleForPlateAssignmentDTO)

            Dim lResult As List(Of SampleForPlateAssignmentDTO) = New List(Of SampleForPlateAssignmentDTO)()
            Dim l = aSampleIds.Count()
            ' Batches keep each query's id list to at most 1000. For example, 2500 ids give i = 0,
            ' 1000 and 2000, with the last batch taking 500. 2000 ids also reach i = 2000, where
            ' that final batch is empty.
            For i = 0 To l Step 1000
                lResult.AddRange(
                    (
                        From sc In Me.Session.Context.RndvSc
                        Join id In aSampleIds.Skip(i).Take(1000) On sc.SC Equals id
                        Join ss In Me.Session.Context.RndvSs
                            On sc.SS Equals ss.SS
                        Select New SampleForPlateAssignmentDTO With
                        {
                            .Id = sc.SC,
                            .ShortDescription = sc.SC_VALUE,
                            .Status = ss.DESCRIPTION,
                            .SampleTypeShortDescription = sc.ST_SHORT_DESC,
                            .Description = sc.DESCRIPTION
                        }
                    ).ToList()
                )
            Next

            ' Throws only when no id matched at all; partial misses are not reported.
            If lResult.Count = 0 Then
                Throw New BusinessException(GetTranslatedException("SampleNotFound"))
            End If


            Return lResult
        End Function
        Private Function ISample_GetSamplesForPlateAssignment(ByVal aSampleIds As List(Of Decimal)) As List(Of SampleForPlateAssignmentDTO) Implements ISample.GetSamplesForPlateAssignment

            Return GetSamplesForPlateAssignment(aSampleIds)

        End Function
        Friend Function GetHeader(aSampleId As Decimal?) As SampleFullDTO

            Dim lSample As SampleSequenceRecord

            ' GetSample throws when the id is unknown, so the code below can rely on lSample.
            lSample = (GetSample(aSampleId))

            Dim lResult = New SampleFullDTO

            CustomMapper.Map(lSample, lResult)

            ' Attributes and locations are loaded separately by id, after the base mapping fills
            ' the rest of the DTO.
            lResult.Attributes = Attributes.GetHeaders(aSampleId.Value).ToList()

            lResult.LocationTypes = Locations.GetSampleLocations(aSampleId.Value)

            ' Runs last, after attributes and locations are set on the DTO.
            Dim lUserNameLoader = New UserNameLoader(Session)
            lUserNameLoader.Load(lResult)



            Return lResult

        End Function

        Private Function ISample_GetHeader(aSampleId As Decimal?) As SampleFullDTO Implements ISample.GetHeader

            Return GetHeader(aSampleId)

        End Function

        Friend Function GetHeader(aSampleShortDescription As String) As SampleHeaderDTO

            ' Single throws when no sample, or more than one sample, has this short description.
            ' Unlike the id overload, this is not turned into a BusinessException.
            Dim lResult = (From lSc In Session.Context.RndvSc
                           Where lSc.SC_VALUE = aSampleShortDescription
                           Select lSc
                           ).Select(CustomMapper.RndvSc_Dto).Single()

            Dim lUserNameLoader = New UserNameLoader(Session)
            lUserNameLoader.Load(lResult)

            Return lResult

        End Function

        Private Function ISample_GetHeader(aSampleShortDescription As String) As SampleHeaderDTO Implements ISample.GetHeader
            Return GetHeader(aSampleShortDescription)
        End Function

        Friend Function GetMandatoryInfoFields(aSample As SampleFullDTO) As IEnumerable(Of InfoFieldFullDTO)

            Dim lMandFields As List(Of InfoFieldFullDTO) = New List(Of InfoFieldFullDTO)

            ' AndAlso checks InfoCards only after HasMandatoryInfoFields is true. Otherwise the
            ' empty list is returned.
            If (HasMandatoryInfoFields(aSample) AndAlso aSample.InfoCards IsNot Nothing) Then
                ' Flattens the fields of every info card and keeps only those whose IsMandatory is
                ' ThreeState.Yes.
                lMandFields =
                    (From lIc In aSample.InfoCards
                        From lIi In lIc.InfoFields
                        Where lIi.IsMandatory = ThreeState.Yes
                        Select lIi).ToList
            End If

            Return lMandFields


        End Function

        Private Function ISample_GetMandatoryInfoFields(aSample As SampleFullDTO) As IEnumerable(Of InfoFieldFullDTO) Implements ISample.GetMandatoryInfoFields
            Return GetMandatoryInfoFields(aSample)
        End Function

    End Class

End Namespace
