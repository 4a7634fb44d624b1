' Reads and edits the links between request templates and sample types (RndvRtSt rows) through the
' session's Entity Framework context. The read methods load one template with GetRequestTemplate,
' walk its RndvRtSt collection and enrich each link from the linked sample type reached through
' NavigableRndvRtSt. Writes enter through Update: it numbers new items, compares the new list with
' the old one, and only on a difference calls Save. Save pairs each new item with an old one,
' AddOrUpdate sends it to AddSampleType or UpdateSampleType, and old items left unpaired are
' removed. Each add, update or delete stamps an audit WHAT value, and attribute children go
' through one lazily created attributes helper.
Imports System.Data.Entity
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports Ninject.Infrastructure.Language
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF.ExtensionMethods

Namespace RequestTemplate
    ''' <summary>
    ''' Works on the session's context, so every lookup and change below is made in that session's
    ''' unit of work.
    ''' </summary>
    Public Class RequestTemplateSampleTypes
        Inherits BusinessLayer.EF.Base.BusinessObject
        Implements IRequestTemplateSampleTypes

#Region "Members"
        ''' <summary>
        ''' Created on first use by the Attributes property and then reused by every method of this
        ''' instance.
        ''' </summary>
        Private mRequestTemplateSampleTypeAttributes As RequestTemplateSampleTypeAttributes

#End Region 'Members

#Region "Constructor"

        ''' <summary>
        ''' The session is handed to the base object, and Session.Context is the data access used by
        ''' every method here.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region 'Constructor

#Region "Methods"

        ''' <summary>
        ''' Unlike GetHeaderRelations, a link whose sample type cannot be reached is not an error:
        ''' it falls back to a context lookup by ST and is skipped if that also fails.
        ''' </summary>
        Friend Function GetFullRelations(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?) As IQueryable(Of RequestTemplateSampleTypeFullDTO) Implements IRequestTemplateSampleTypes.GetFullRelations
            Dim lUvrt As RequestTemplateRecord = GetRequestTemplate(aRequestTemplateId, aRequestTemplateVersion)
            Dim lRequestTemplateSampleType As New List(Of RequestTemplateSampleTypeFullDTO)

            For Each lSampleType In lUvrt.RndvRtSt
                Dim lSampleTypeDto As New RequestTemplateSampleTypeFullDTO
                CustomMapper.Map(lSampleType, lSampleTypeDto)

                Dim lNavigableSampleType = New NavigableRndvRtSt(Session, lSampleType, True)
                Dim lItemFromDatabase = lNavigableSampleType.RndvSt

                If lItemFromDatabase Is Nothing Then
                    ' Fallback path: only ShortDescription is filled, so Description and the
                    ' context fields stay as CustomMapper left them.
                    Dim lSampleTypeFromContext = Session.Context.RndvSt.FirstOrDefault(Function(x) x.ST = lSampleType.ST)

                    If lSampleTypeFromContext Is Nothing Then Continue For

                    lSampleTypeDto.ShortDescription = lSampleTypeFromContext.SHORT_DESC
                Else
                    lSampleTypeDto.Description = lItemFromDatabase.DESCRIPTION
                    lSampleTypeDto.ShortDescription = lItemFromDatabase.SHORT_DESC
                    lSampleTypeDto.SampleTypeContext = lItemFromDatabase.CONTEXT
                    lSampleTypeDto.SampleTypeContextDescription = If(lItemFromDatabase.RndvContext Is Nothing, Nothing, lItemFromDatabase.RndvContext.DESCRIPTION)
                End If

                ' Attribute headers are keyed by the full link identity, so two links to the same
                ' ST with different Sequence values get separate attribute sets.
                lSampleTypeDto.Attributes = Attributes.GetHeaders(lSampleTypeDto.RT, lSampleTypeDto.Version, lSampleTypeDto.ST, lSampleTypeDto.ST_Version, lSampleTypeDto.Sequence)
                ' ST_Version -1 marks a link that uses the current version; Save turns the flag
                ' back into -1 on write. For example, ST_Version 3 gives False and Nothing gives
                ' False.
                lSampleTypeDto.UseCurrentVersion = lSampleTypeDto.ST_Version IsNot Nothing AndAlso lSampleTypeDto.ST_Version = -1
                lRequestTemplateSampleType.Add(lSampleTypeDto)
            Next

            ' Sorted by Position after all links are built, so the order of RndvRtSt does not
            ' matter. Positions 2, 1, 3 come out as 1, 2, 3.
            Return lRequestTemplateSampleType.OrderBy(Function(aX) aX.Position).AsQueryable()
        End Function

        ''' <summary>
        ''' Any link whose sample type cannot be reached throws InconsistencyException, so one
        ''' broken link fails the whole call.
        ''' </summary>
        Friend Function GetHeaderRelations(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?) As IQueryable(Of RequestTemplateSampleTypeHeaderDTO) Implements IRequestTemplateSampleTypes.GetHeaderRelations
            Dim lUvrt As RequestTemplateRecord = GetRequestTemplate(aRequestTemplateId, aRequestTemplateVersion)
            Dim lRequestTemplateSampleType As New List(Of RequestTemplateSampleTypeHeaderDTO)

            For Each lSampleType In lUvrt.RndvRtSt
                Dim lSampleTypeDto As New RequestTemplateSampleTypeHeaderDTO
                CustomMapper.Map(lSampleType, lSampleTypeDto)

                Dim lNavigableSampleType = New NavigableRndvRtSt(Session, lSampleType, True)
                Dim lItemFromDatabase = lNavigableSampleType.RndvSt

                If lItemFromDatabase Is Nothing Then Throw New InconsistencyException(GetTranslatedException("SampleTypeNotFound"))

                lSampleTypeDto.Description = lItemFromDatabase.DESCRIPTION
                lSampleTypeDto.SampleTypeContext = lItemFromDatabase.CONTEXT
                lRequestTemplateSampleType.Add(lSampleTypeDto)
            Next

            ' No ordering is applied here, so items keep the order of the template's RndvRtSt
            ' collection.
            Return lRequestTemplateSampleType.AsQueryable()
        End Function

        ''' <summary>
        ''' Returns the sample type records themselves, not the links, and copies only the link's
        ''' SEQ onto each one. A sample type linked twice therefore appears twice with different
        ''' Sequence values.
        ''' </summary>
        Friend Function GetFull(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?) As IQueryable(Of SampleTypeFullDTO) Implements IRequestTemplateSampleTypes.GetFull
            Dim lUvrt As RequestTemplateRecord = GetRequestTemplate(aRequestTemplateId, aRequestTemplateVersion)
            Dim lRequestTemplateSampleType As New List(Of SampleTypeFullDTO)

            For Each lSampleType In lUvrt.RndvRtSt
                Dim lNavigableSampleType = New NavigableRndvRtSt(Session, lSampleType, True)
                Dim lItemFromDatabase = lNavigableSampleType.RndvSt

                If lItemFromDatabase Is Nothing Then Throw New InconsistencyException(GetTranslatedException("SampleTypeNotFound"))

                Dim lSampleTypeDto As New SampleTypeFullDTO
                CustomMapper.Map(lItemFromDatabase, lSampleTypeDto)

                lSampleTypeDto.Sequence = lSampleType.SEQ
                lRequestTemplateSampleType.Add(lSampleTypeDto)
            Next

            Return lRequestTemplateSampleType.AsQueryable()
        End Function

        ''' <summary>
        ''' Only templates whose ACTIVE is NullableBool.True are returned, and only four fields are
        ''' projected. The query runs once at ToList, and the result is copied into a second list
        ''' before being exposed as IQueryable.
        ''' </summary>
        Friend Function GetRequestTemplatesSampleTypes() As IQueryable(Of RequestTemplateFullDTO) Implements IRequestTemplateSampleTypes.GetRequestTemplatesSampleTypes
            Dim lFull = New List(Of RequestTemplateFullDTO)
            Dim lConvert = (From lUvrt In Session.Context.RndvRt
                            Where lUvrt.ACTIVE = NullableBool.True
                            Select New RequestTemplateFullDTO With {
                                      .ID = lUvrt.RT,
                                      .ObjectVersion = lUvrt.VERSION,
                                      .Description = lUvrt.DESCRIPTION,
                                      .Status = lUvrt.SS
                                  }).ToList()

            For Each lUvrt As RequestTemplateFullDTO In lConvert
                lFull.Add(lUvrt)
            Next

            Return lFull.AsQueryable()
        End Function

        ''' <summary>
        ''' Sequences and positions are assigned to the new items before the comparison. Items that
        ''' only needed numbering therefore also count as different from the old list.
        ''' </summary>
        Friend Sub Update(aNewSampleTypes As List(Of RequestTemplateSampleTypeFullDTO), aOldSampleTypes As List(Of RequestTemplateSampleTypeFullDTO), aParentId As Decimal?, aParentVersion As Decimal?)
            'Assign position number to new items
            SequenceCalculator.AssignSequenceToNewItems(aNewSampleTypes.ToEnumerable)
            SequenceCalculator.AssignPositionToNewItems(aNewSampleTypes.ToEnumerable)

            SequenceCalculator.VerifyAndUpdatePositions(aNewSampleTypes.ToEnumerable, True)

            'Verify and update
            If CompareObjectsUtils.GetObjectComparer().Compare(aNewSampleTypes, aOldSampleTypes).Differences.Any() Then
                ' Save runs only when the comparer finds at least one difference, so an unchanged
                ' list touches neither the context nor the audit fields.
                Save(aNewSampleTypes, aOldSampleTypes, aParentId, aParentVersion)
            End If
        End Sub

        ''' <summary>
        ''' Adds a row for each DTO with no existence check and no audit WHAT value. aParentVersion
        ''' must have a value or .Value throws.
        ''' </summary>
        Friend Sub InsertSampleTypes(aSampleTypes As List(Of RequestTemplateSampleTypeFullDTO), aParentVersion As Decimal?)
            For Each lSampleType In aSampleTypes
                Dim lNewSampleType As New RndvRtSt
                CustomMapper.Map(lSampleType, lNewSampleType)

                ' Count-based frequencies always store unit "rq", whatever unit the DTO carried.
                ' The same override appears in AddSampleType and UpdateSampleType.
                lNewSampleType.FREQ_UNIT = If(lNewSampleType.FREQ_TP = FrequencyType.CountBased, "rq", lNewSampleType.FREQ_UNIT)

                ' VERSION is overwritten with the parent version, so every row lands on that
                ' template version regardless of the DTO's Version.
                lNewSampleType.VERSION = aParentVersion.Value
                Me.Session.Context.RndvRtSt.AddFast(Me.Session.Context, lNewSampleType)
            Next
        End Sub

        ''' <summary>
        ''' Every sample type must share the template's context. When the template context is
        ''' Nothing every item passes. A sample type whose SampleTypeContext is Nothing also passes,
        ''' because the nullable comparison yields Nothing and If treats that as False.
        ''' </summary>
        Friend Sub ValidateSampleTypes(aRequestTemplateContext As Decimal?, aSampleTypes As List(Of RequestTemplateSampleTypeFullDTO))
            For Each lSampleType In aSampleTypes
                If (aRequestTemplateContext IsNot Nothing AndAlso aRequestTemplateContext <> lSampleType.SampleTypeContext) Then
                    Throw New BusinessException(GetTranslatedException("StContextRtContext"))
                End If
            Next
        End Sub

#Region "Private"
        Private Function GetSampleTypeCount(aParentId As Decimal?, aParentVersion As Decimal?) As Integer
            ' Both keys are read with .Value, so a Nothing id or version throws before the query
            ' runs.
            Return Session.Context.RndvRtSt.Where(Function(x) x.RT = aParentId.Value AndAlso x.VERSION = aParentVersion.Value).Count()
        End Function

        ''' <summary>
        ''' aOldSampleTypes is changed in place: each old item paired with a new one is removed.
        ''' What remains after the first loop is the set to delete, so the caller's list shrinks.
        ''' </summary>
        Private Sub Save(aNewSampleTypes As IEnumerable(Of RequestTemplateSampleTypeFullDTO), aOldSampleTypes As ICollection(Of RequestTemplateSampleTypeFullDTO), aParentId As Decimal?, aParentVersion As Decimal?)
            For Each lNewSampleType In aNewSampleTypes
                ' An item flagged UseCurrentVersion is stored with ST_Version -1, the same marker
                ' GetFullRelations reads back into the flag.
                If lNewSampleType.UseCurrentVersion Then
                    If lNewSampleType.ST_Version Is Nothing OrElse lNewSampleType.ST_Version <> -1 Then
                        lNewSampleType.ST_Version = -1
                    End If
                End If

                ' Pairing needs all four keys to match. An item whose Sequence changed finds no
                ' old partner and is later treated as new, while its old entry is deleted.
                Dim lOldSampleType = aOldSampleTypes.FirstOrDefault(Function(aX) aX.ST.Equals(lNewSampleType.ST) AndAlso
                                                                aX.RT.Equals(lNewSampleType.RT) AndAlso aX.Version.Equals(lNewSampleType.Version) AndAlso
                                                                aX.Sequence.Equals(lNewSampleType.Sequence))

                'Check if RnDVRT_ST should be added or updated
                Dim lItemFromDb As RndvRtSt = Session.Context.RndvRtSt.FindFast(Session.Context, aParentId, aParentVersion, lNewSampleType.ST, lNewSampleType.Sequence)

                If lOldSampleType IsNot Nothing Then
                    aOldSampleTypes.Remove(lOldSampleType)
                End If

                ' Add or update is chosen by the database lookup, not by the pairing. A new item
                ' with no old partner but an existing row is still updated.
                AddOrUpdate(lNewSampleType, lOldSampleType, lItemFromDb, aParentId, aParentVersion)
            Next

            'Items which are before found in database but not anymore in new collection should be removed
            For Each lRequestSampleTypeToRemove In aOldSampleTypes.Select(Function(lOldSampleType) New With {.lItemFromDatabase = Session.Context.RndvRtSt.FindFast(Session.Context, aParentId, aParentVersion, lOldSampleType.ST, lOldSampleType.Sequence), .lAttributes = lOldSampleType.Attributes})
                ' Deletes only old items that still have a row. Their WHAT is set to deletion
                ' before the audit description is built from it.
                If lRequestSampleTypeToRemove.lItemFromDatabase IsNot Nothing Then
                    lRequestSampleTypeToRemove.lItemFromDatabase.WHAT = What.STDeletion.ToString
                    Dim lShortDesc As String
                    Dim lNavigaleSampleType = New NavigableRndvRtSt(Session, lRequestSampleTypeToRemove.lItemFromDatabase, True)
                    Dim lSampleType = lNavigaleSampleType.RndvSt
                    ' When the sample type cannot be reached or found, lShortDesc stays Nothing
                    ' and the audit parameter ST_SHORT_DESC is Nothing.
                    If lSampleType Is Nothing Then
                        Dim lSampleTypeFromContext = Session.Context.RndvSt.FirstOrDefault(Function(x) x.ST = lRequestSampleTypeToRemove.lItemFromDatabase.ST)
                        If lSampleTypeFromContext IsNot Nothing Then lShortDesc = lSampleTypeFromContext.SHORT_DESC
                    Else
                        lShortDesc = lSampleType.SHORT_DESC
                    End If
                    Dim lParameters = New Dictionary(Of String, Object)
                    lParameters.Add("ST_SHORT_DESC", lShortDesc)
                    lRequestSampleTypeToRemove.lItemFromDatabase.SetAuditWhatDescription(lRequestSampleTypeToRemove.lItemFromDatabase.WHAT, Session, Nothing, lParameters)
                    Session.Context.RndvRtSt.RemoveFast(Session.Context, lRequestSampleTypeToRemove.lItemFromDatabase)
                    If Not lRequestSampleTypeToRemove.lAttributes Is Nothing AndAlso lRequestSampleTypeToRemove.lAttributes.Any Then
                        ' Passes an empty new list against the old attributes, so none of the
                        ' removed link's attributes has a counterpart.
                        Attributes.Update(New List(Of AttributeDTO), lRequestSampleTypeToRemove.lAttributes.ToList, lRequestSampleTypeToRemove.lItemFromDatabase)
                    End If
                End If
            Next
        End Sub

        Private Sub AddOrUpdate(aNewSampleType As RequestTemplateSampleTypeFullDTO, aOldSampleType As RequestTemplateSampleTypeFullDTO, aItemFromDb As RndvRtSt, aParentId As Decimal?, aParentVersion As Decimal?)
            If aItemFromDb Is Nothing Then
                AddSampleType(aNewSampleType, aParentId, aParentVersion)
            Else
                UpdateSampleType(aNewSampleType, aOldSampleType, aItemFromDb)
            End If
        End Sub

        ''' <summary>
        ''' Requires a non-null parent id and version (ThrowForNothing) and non-null ST and Sequence
        ''' on the DTO, all read with .Value.
        ''' </summary>
        Private Sub AddSampleType(aNewSampleType As RequestTemplateSampleTypeFullDTO, aParentId As Decimal?, aParentVersion As Decimal?)
            TypeHelpers.ThrowForNothing(aParentId, aParentVersion, "AddSampleType")

            ' The template supplies defaults for FREQ_UNIT and INVERT_FREQ.
            Dim lUvrt = Session.Context.RndvRt.FindFast(Session.Context, aParentId, aParentVersion)

            ' Defaults when adding: DELAY 0, NR_PLANNED_SC 1 when unset, FREQ_TP Always when 0,
            ' and INVERT_FREQ False when the template's is Undefined. For example, an unset unit
            ' on a template with unit "dd" and type Always stores "dd".
            Dim lNewSampleType = New RndvRtSt With {
                    .DELAY = 0,
                    .FREQ_UNIT = If(aNewSampleType.FrequencyUnit IsNot Nothing, aNewSampleType.FrequencyUnit, lUvrt.FREQ_UNIT),
                    .FREQ_VAL = aNewSampleType.FrequencyValue,
                    .INHERIT_AU = If(aNewSampleType.InheritAttributes = Nothing, ThreeState.NotSpecified, aNewSampleType.InheritAttributes),
                    .INVERT_FREQ = If(lUvrt.INVERT_FREQ = NullableBool.Undefined, NullableBool.False, lUvrt.INVERT_FREQ),
                    .LAST_CNT = aNewSampleType.LastCount,
                    .LAST_SCHED = aNewSampleType.LastScheduled,
                    .LAST_VAL = aNewSampleType.LastValue,
                    .NR_PLANNED_SC = If(aNewSampleType.NumberOfPlannedSamples IsNot Nothing, aNewSampleType.NumberOfPlannedSamples, 1),
                    .FREQ_TP = If(aNewSampleType.FrequencyType = 0, FrequencyType.Always, aNewSampleType.FrequencyType),
                    .RT = aParentId.Value,
                    .VERSION = aParentVersion.Value,
                    .ST = aNewSampleType.ST.Value,
                    .ST_VERSION = aNewSampleType.ST_Version,
                    .SEQ = aNewSampleType.Sequence.Value,
                    .POSITION = aNewSampleType.Position
                }

            lNewSampleType.FREQ_UNIT = If(lNewSampleType.FREQ_TP = FrequencyType.CountBased, "rq", lNewSampleType.FREQ_UNIT)

            ' The audit description is built before AddFast, so the new row carries its insertion
            ' WHAT and description when added.
            lNewSampleType.WHAT = What.STInsertion.ToString
            Dim lParameters = New Dictionary(Of String, Object)
            lParameters.Add("ST_SHORT_DESC", aNewSampleType.ShortDescription)
            lNewSampleType.SetAuditWhatDescription(lNewSampleType.WHAT, Session, Nothing, lParameters)
            Me.Session.Context.RndvRtSt.AddFast(Me.Session.Context, lNewSampleType)

            If aNewSampleType.Attributes IsNot Nothing AndAlso aNewSampleType.Attributes.Any Then
                Dim lAttributes = aNewSampleType.Attributes.ToList()

                For Each lAttribute In lAttributes
                    ' Attributes are re-parented to the template id and version of this call,
                    ' overriding whatever the DTO held.
                    lAttribute.ParentId = aParentId
                    lAttribute.ParentVersion = aParentVersion
                Next

                ' The row is looked up again by its keys so that Attributes.Update gets the
                ' instance held by the context.
                Dim lTempRndvRtSt As RndvRtSt = Session.Context.RndvRtSt.FindFast(Session.Context, aParentId, aParentVersion, aNewSampleType.ST, aNewSampleType.Sequence)

                ' Passing an empty old list means every attribute of a new link is handled as new.
                Attributes.Update(lAttributes, New List(Of AttributeDTO), lTempRndvRtSt)

            End If
        End Sub

        ''' <summary>
        ''' The comparison baseline is the old DTO when Save found one; otherwise it is the current
        ''' row mapped into a DTO.
        ''' </summary>
        Private Sub UpdateSampleType(aNewSampleType As RequestTemplateSampleTypeFullDTO, aOldSampleType As RequestTemplateSampleTypeFullDTO, aItemFromDb As RndvRtSt)
            Dim lResult As ComparisonResult

            Dim lParamCompare = CompareObjectsUtils.GetObjectComparer(GetType(RequestTemplateSampleTypeFullDTO))

            Dim lOldItem As RequestTemplateSampleTypeFullDTO = New RequestTemplateSampleTypeFullDTO()
            If aOldSampleType IsNot Nothing Then
                lOldItem = aOldSampleType
            Else
                CustomMapper.Map(aItemFromDb, lOldItem)
            End If

            lResult = lParamCompare.Compare(aNewSampleType, lOldItem)

            If lResult.Differences.Any() Then
                Dim lNewItem As RequestTemplateSampleTypeFullDTO = New RequestTemplateSampleTypeFullDTO()
                ' lNewItem starts as a copy of the stored row, and the differences found in
                ' lResult are then set on it with SetObjectDifferenceOnly.
                CustomMapper.Map(aItemFromDb, lNewItem)

                lResult.SetObjectDifferenceOnly(lNewItem)

                ' InheritAttributes is set from the incoming DTO, using the same NotSpecified
                ' fallback as AddSampleType.
                lNewItem.InheritAttributes = If(aNewSampleType.InheritAttributes = Nothing, ThreeState.NotSpecified, aNewSampleType.InheritAttributes)

                ' SEQ is one of the keys passed to FindFast, so a sequence change removes the row
                ' and adds a copy with the new values instead of editing it in place.
                If lNewItem.Sequence.Value <> aItemFromDb.SEQ Then
                    Dim lRequestTemplateSampleType = New RndvRtSt
                    ' The copy is taken before RemoveFast, so fields not present on the DTO
                    ' survive the re-add.
                    Mapper.Map(Of RndvRtSt, RndvRtSt)(aItemFromDb, lRequestTemplateSampleType)

                    Session.Context.RndvRtSt.RemoveFast(Session.Context, aItemFromDb)
                    CustomMapper.Map(lNewItem, lRequestTemplateSampleType)

                    lRequestTemplateSampleType.FREQ_UNIT = If(lRequestTemplateSampleType.FREQ_TP = FrequencyType.CountBased, "rq", lRequestTemplateSampleType.FREQ_UNIT)
                    Session.Context.RndvRtSt.AddFast(Session.Context, lRequestTemplateSampleType)

                Else
                    ' Same sequence: the DTO values are mapped directly onto the tracked row.
                    CustomMapper.Map(lNewItem, aItemFromDb)

                    aItemFromDb.FREQ_UNIT = If(aItemFromDb.FREQ_TP = FrequencyType.CountBased, "rq", aItemFromDb.FREQ_UNIT)
                End If
            End If

            ' Looked up by the new DTO's keys, which after a sequence change point to the re-added
            ' row. If nothing is found, the audit below falls back to aItemFromDb.
            Dim lDbItem = Session.Context.RndvRtSt.FindFast(Session.Context, aNewSampleType.RT, aNewSampleType.Version, aNewSampleType.ST, aNewSampleType.Sequence)

            ' A missing new or old attribute collection is replaced by an empty list, so
            ' Attributes.Update always receives two lists.
            Attributes.Update(If(aNewSampleType.Attributes IsNot Nothing, aNewSampleType.Attributes.ToList, New List(Of AttributeDTO)), If(aOldSampleType IsNot Nothing AndAlso aOldSampleType.Attributes IsNot Nothing, aOldSampleType.Attributes.ToList, New List(Of AttributeDTO)), lDbItem)

            Dim lAuditItem As RndvRtSt = If(lDbItem IsNot Nothing, lDbItem, aItemFromDb)
            ' The update audit is written even when no field differed, because Save reaches this
            ' method for every item that has a row.
            lAuditItem.WHAT = What.STUpdate.ToString
            Dim lParameters = New Dictionary(Of String, Object)
            lParameters.Add("ST_SHORT_DESC", aNewSampleType.ShortDescription)
            lAuditItem.SetAuditWhatDescription(lAuditItem.WHAT, Session, Nothing, lParameters)
            Session.Context.Entry(lAuditItem).CurrentValues.SetValues(lAuditItem)
        End Sub

        ''' <summary>
        ''' Every public read method depends on this: a missing template raises BusinessException
        ''' instead of returning Nothing.
        ''' </summary>
        Private Function GetRequestTemplate(aRequestTemplateId As Decimal?, aRequestTypeVersion As Decimal?) As RequestTemplateRecord
            Dim lRequestTemplate = Session.Context.RndvRt.FindFast(Session.Context, aRequestTemplateId, aRequestTypeVersion)

            If lRequestTemplate Is Nothing Then Throw New BusinessException(GetTranslatedException("RequestTemplateNotFound"))

            Return lRequestTemplate
        End Function
#End Region 'Private

#End Region 'Methods

#Region "Properties"

        ''' <summary>
        ''' Built on first access with this instance's Session, so attribute changes go to the same
        ''' context as the link rows.
        ''' </summary>
        Private ReadOnly Property Attributes As RequestTemplateSampleTypeAttributes
            Get
                If mRequestTemplateSampleTypeAttributes Is Nothing Then
                    mRequestTemplateSampleTypeAttributes = New RequestTemplateSampleTypeAttributes(Session)
                End If

                Return mRequestTemplateSampleTypeAttributes
            End Get
        End Property

#End Region 'Properties

    End Class
End Namespace
