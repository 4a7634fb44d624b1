' Copies a stored sample into a new sample record, and applies a partial update to an existing
' sample header. CopyInternal reads the source header, gives the passed record a new sequence id,
' links the copy to every request that held the source, resets its status and dates, copies
' attributes, locations, info cards and parameter groups, and builds its code mask from the
' source's lowest-sequence request or from the sample alone. UpdateSampleRecord loads the stored
' record, overlays only the compared differences, and logs a change event. Both only add or alter
' entities in Session.Context; neither saves changes.
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
    Partial Public Class Sample
        Inherits Base.BusinessObject
        Implements RnD.BusinessLayer.Interfaces.Sample.ISample

#Region "Ctor"
#End Region

#Region "Public"

#End Region

#Region "Internal"

        Private Function CopyInternal(aCurrentSample As SampleSequenceRecord) As SampleFullDTO
            ' The source id is kept here because aCurrentSample.SC is overwritten with a new
            ' sequence value below, and every later copy step needs both ids.
            Dim lSourceSampleId As Decimal = aCurrentSample.SC
            Dim lSampleHeaderDTO As SampleHeaderDTO = GetHeader(lSourceSampleId)
            Dim lSampleDTO As SampleFullDTO = Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(lSampleHeaderDTO)

            ' request
            Dim lSourceRequestsDetails = (From lRqSc In Session.Context.RndvRqSc Where lRqSc.SC = aCurrentSample.SC Select Request = lRqSc.RQ, RequestTemplate = lRqSc.RndvRq.RT, Version = lRqSc.RndvRq.RT_VERSION).ToList()

            ' insert RV_SC
            aCurrentSample.SC = SequenceGenerator.GetSequence(Of SampleSequenceRecord)()

            ' attach SC to requests
            For Each lSourceRequestDetails In lSourceRequestsDetails
                ' Looks for the request template's entry for this sample type and version;
                ' SingleOrDefault throws if the template lists that pair more than once.
                Dim lCurrentSourceRequestTemplateSTVersion = (From lRtSt In Session.Context.RndvRtSt Where lRtSt.RT = lSourceRequestDetails.RequestTemplate AndAlso lRtSt.VERSION = lSourceRequestDetails.Version AndAlso lRtSt.ST = aCurrentSample.ST AndAlso lRtSt.ST_VERSION = aCurrentSample.ST_VERSION).SingleOrDefault
                Dim lSeq As Decimal
                If lCurrentSourceRequestTemplateSTVersion Is Nothing Then
                    ' The source's own link to this request is always among these rows, so Max has
                    ' at least one value.
                    lSeq = (From lRqSc In Session.Context.RndvRqSc Where lRqSc.RQ = lSourceRequestDetails.Request Select lRqSc.SEQ).Max()
                Else
                    lSeq = lCurrentSourceRequestTemplateSTVersion.SEQ
                End If

                Dim lNewRequestSample As New RndvRqSc()
                lNewRequestSample.RQ = lSourceRequestDetails.Request
                lNewRequestSample.SC = aCurrentSample.SC
                ' The new link follows the chosen sequence, e.g. a template SEQ of 3 gives 4, or a
                ' current highest link SEQ of 5 gives 6.
                lNewRequestSample.SEQ = lSeq + 1
                lNewRequestSample.WHAT = What.LibeAppreczone1.GetDescription
                Session.Context.RndvRqSc.AddFast(Session.Context, lNewRequestSample)
            Next

            ' insert new sample data (header and items)
            Dim lRndvSc As New SampleSequenceRecord
            ' One timestamp is shared by the creation date, sampling date and code generation so
            ' they all agree.
            Dim lSolutionNow As DateTimeOffset = TimeZone.ClientTimeZoneNow()
            ' lRndvSc holds the source header values and is passed to the audit call below.
            CustomMapper.Map(lSampleHeaderDTO, lRndvSc)


            'set rndv_sc.WHAT to description of Symbol WHAT and referenced enum
            aCurrentSample.WHAT = What.LibeiLspStudy.GetDescription
            aCurrentSample.SetAuditWhatDescription(aCurrentSample.WHAT, Session, lRndvSc, Nothing)

            ' The copy starts from a fixed status value rather than the source's status.
            aCurrentSample.SS = CDec(1000000)
            ' The active lifecycle version is looked up through the session cache keyed by
            ' lifecycle id; LC must have a value or .Value throws.
            aCurrentSample.LC_VERSION = Session.Cache.LifeCycleVersionCache.GetOrAdd(aCurrentSample.LC.Value, Function(aLifeCycleId)
                                                                                                                   Return VersionValidator.GetActiveVersion(Of RndvLc)(aLifeCycleId, -1D)
                                                                                                               End Function)
            aCurrentSample.EXEC_END_DATE = Nothing
            aCurrentSample.EXEC_START_DATE = Nothing
            aCurrentSample.CREATION_DATE = lSolutionNow
            aCurrentSample.SAMPLING_DATE = lSolutionNow
            aCurrentSample.CREATED_BY = Session.User.UserId

            ' Each copy helper reads rows of the source id and writes them under the new id, so it
            ' must run after the new SC is assigned.
            lSampleDTO.Attributes = Attributes.CopyAttributes(Of RndvScAu)(Session.Context.RndvScAu, Function(x) x.SC = lSourceSampleId, aCurrentSample.SC)
            lSampleDTO.LocationTypes = Locations.CopySampleLocations(lSourceSampleId, aCurrentSample.SC)
            lSampleDTO.InfoCards = InfoCards.CopyInfoCards(lSourceSampleId, aCurrentSample.SC)

            Dim lSampleTemplate As SampleTypeRecord = Session.Context.RndvSt.FindFast(Session.Context, aCurrentSample.ST, aCurrentSample.ST_VERSION)
            Dim lCurrentSampleRequestSampleList As List(Of RndvRqSc) = (From x In Session.Context.RndvRqSc Where x.SC = lSourceSampleId).ToList()
            If lCurrentSampleRequestSampleList.Count > 0 Then
                ' The link with the lowest SEQ decides which request drives the code mask, e.g.
                ' links with SEQ 2 and 5 pick the request at 2.
                Dim lSeq As Decimal = lCurrentSampleRequestSampleList.Min(Function(x) x.SEQ)
                Dim lRndvRq As RequestRecord = lCurrentSampleRequestSampleList.First(Function(x) x.SEQ = lSeq).RndvRq
                ' A link without its request is treated as inconsistent data.
                If lRndvRq Is Nothing Then
                    Throw New InconsistencyException(String.Format(GetTranslatedException("SampleDescNotFound"), aCurrentSample.ST_SHORT_DESC))
                Else
                    Dim lRqT As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, lRndvRq.RT, lRndvRq.RT_VERSION)
                    Dim lRqH As RequestHeaderDTO = Request.GetHeader(lRndvRq.RQ)
                    lSampleDTO.CodeMask = RequestChildElementCodeGenerator.Generate(lRqH, lRqT, lSampleDTO, lSampleTemplate, lSolutionNow)
                End If
            Else
                ' With no request links, the code mask comes from the sample's own header and type
                ' template.
                Dim lParentElement As SampleFullDTO = Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(lSampleHeaderDTO)
                lSampleDTO.CodeMask = SampleCodeGenerator.Generate(lParentElement, lSampleTemplate, lSolutionNow)
            End If


            ' 2.23.3 add default value of RV_SC.VALUE with short description
            aCurrentSample.SC_VALUE = lSampleDTO.CodeMask
            ' SC_VALUE is set before the add so the new record carries its generated code.
            Session.Context.RndvSc.AddFast(Session.Context, aCurrentSample)
            Me.InsertEvent(aCurrentSample, EventType.RequestSampleCreated, New CustomKeyValuePair(Of String, Object)() {New CustomKeyValuePair(Of String, Object)("SHORT_DESC", aCurrentSample.SC_VALUE)})

            ' Parameter groups are copied after the sample record is added to the context.
            lSampleDTO.ParameterGroups = ParameterGroups.CopyParameterGroups(lSourceSampleId, aCurrentSample.SC)

            Return lSampleDTO
        End Function

        Private Sub UpdateSampleRecord(aSampleHeaderDTO As SampleHeaderDTO, aComparisonResult As ComparisonResult)

            ' aSampleHeaderDTO.ID must have a value, otherwise .Value throws before the lookup.
            Dim lSampleRecord As SampleSequenceRecord = Session.Context.RndvSc.FindFast(Session.Context, aSampleHeaderDTO.ID.Value)

            If lSampleRecord Is Nothing Then
                'throw exception
                Throw New ArgumentException(String.Format(GetTranslatedException("SampleDescNotFound"), aSampleHeaderDTO.CodeMask))
            End If


            'get DTO direct from selected record
            Dim lOriginalSampleHeaderDTO As SampleHeaderDTO = New SampleHeaderDTO()
            ' The baseline DTO comes from the stored record, so fields the comparison did not flag
            ' keep their stored values when mapped back.
            CustomMapper.Map(lSampleRecord, lOriginalSampleHeaderDTO)

            'set only changed properties in DTO
            aComparisonResult.SetObjectDifferenceOnly(lOriginalSampleHeaderDTO)

            'update record with DTO
            CustomMapper.Map(lOriginalSampleHeaderDTO, lSampleRecord)

            'set rs_sc.WHAT to description of Symbol WHAT and referenced enum
            lSampleRecord.WHAT = What.SampleHeaderUpdated.GetDescription

            ' The change event records the sample's type version as its detail value.
            Me.InsertEvent(lSampleRecord, EventType.RequestSampleChanged, New CustomKeyValuePair(Of String, Object)() {New CustomKeyValuePair(Of String, Object)("ST_VERSION", lSampleRecord.ST_VERSION)})

            ' The record's values are written into the context entry's current values.
            Session.Context.Entry(lSampleRecord).CurrentValues.SetValues(lSampleRecord)
        End Sub

#End Region

#Region "Protected"

#End Region

#Region "Private"


#End Region

#Region "Overrides"

#End Region

    End Class
End Namespace
