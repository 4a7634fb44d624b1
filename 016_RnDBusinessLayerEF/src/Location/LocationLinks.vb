' Reads and writes the location links that tie sample types, request templates, samples and
' requests to a location type, a sequence and a chosen location value. The Get methods load one
' parent's link rows in SEQUENCE order and attach every location of each link's type as the
' choices. PopulateLocationsFor copies a template's links onto a new request or sample, filters
' them by context keys and renumbers them from 1. The Copy methods clone an existing sample's or
' request's links. Update compares new and old DTO lists and, only when they differ, Save adds,
' modifies or removes rows through Session.Context; nothing here calls SaveChanges.
Imports System.Data.Entity
Imports System.Globalization
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Location
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Location
''' <summary>
''' All database access goes through Session.Context from the BusinessObject base, so every row
''' added or removed here joins the session's one context.
''' </summary>
Public Class LocationLinks : Inherits BusinessObject : Implements ILocationLinks


#Region "Constuctors"
    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub
#End Region

#Region "private variables"
    ''' <summary>
    ''' Backing field for the Locations property below; it stays Nothing until the first location
    ''' lookup.
    ''' </summary>
    Private mLocations As Locations

    ''' <summary>
    ''' Created on first use with this object's Session, so location lookups share the same context
    ''' as the link rows.
    ''' </summary>
    Private ReadOnly Property Locations As Locations
        Get
            If mLocations Is Nothing Then
                mLocations = New Locations(Session)
            End If
            Return mLocations
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Builds one DTO per RndvStLo row of the given sample type and version, in SEQUENCE order.
    ''' Each DTO's Locations holds every RndvLo of that row's LO_TYPE, not only the selected one. No
    ''' rows gives an empty list, and each row costs one more query for its locations.
    ''' </summary>
    Public Function GetSampleTypeLocations(aSampleTypeId As Decimal, aVersion As Decimal) As List(Of LocationTypeDTO) Implements ILocationLinks.GetSampleTypeLocations
        GetSampleTypeLocations = New List(Of LocationTypeDTO)

        Dim dbPPs As List(Of RndvStLo) = (From stlo In Session.Context.RndvStLo _
                                         Where stlo.ST = aSampleTypeId AndAlso stlo.VERSION = aVersion Select stlo) _
                                         .OrderBy(Function(stlo) stlo.SEQUENCE).ToList

        For Each stlo As RndvStLo In dbPPs
            If stlo IsNot Nothing Then
                Dim lDto As LocationTypeDTO = CustomMapper.RndvStLo_DtoCompiled.Invoke(stlo)
                ' Replaced with a fresh list so the choices come only from the query below,
                ' whatever the mapper set.
                lDto.Locations = New List(Of LocationHeaderDTO)

                ' Runs once per link row; two links of the same type each load the same locations
                ' again.
                Dim lValues As List(Of RndvLo) = (From lo In Session.Context.RndvLo _
                                            Where lo.LO_TYPE = stlo.LO_TYPE Select lo).ToList

                For Each lValue As RndvLo In lValues
                    Dim locationHeader As LocationHeaderDTO = CustomMapper.RndvLo_DtoCompiled.Invoke(lValue)
                    lDto.Locations.Add(locationHeader)
                Next

                GetSampleTypeLocations.Add(lDto)
            End If
        Next
    End Function
    ''' <summary>
    ''' Same shape as GetSampleTypeLocations, but reads RndvRtLo rows keyed by request template and
    ''' version.
    ''' </summary>
    Public Function GetRequestTemplateLocations(aRequestTemplateId As Decimal, aVersion As Decimal) As List(Of LocationTypeDTO) Implements ILocationLinks.GetRequestTemplateLocations
        GetRequestTemplateLocations = New List(Of LocationTypeDTO)

        Dim dbPPs As List(Of RndvRtLo) = (From rtlo In Session.Context.RndvRtLo _
                                         Where rtlo.RT = aRequestTemplateId AndAlso rtlo.VERSION = aVersion Select rtlo) _
                                         .OrderBy(Function(rtlo) rtlo.SEQUENCE).ToList

        For Each rtlo As RndvRtLo In dbPPs
            If rtlo IsNot Nothing Then
                Dim lDto As LocationTypeDTO = CustomMapper.RndvRtLo_DtoCompiled.Invoke(rtlo)
                lDto.Locations = New List(Of LocationHeaderDTO)

                Dim lValues As List(Of RndvLo) = (From lo In Session.Context.RndvLo _
                                            Where lo.LO_TYPE = rtlo.LO_TYPE Select lo).ToList

                For Each lValue As RndvLo In lValues
                    Dim locationHeader As LocationHeaderDTO = CustomMapper.RndvLo_DtoCompiled.Invoke(lValue)
                    lDto.Locations.Add(locationHeader)
                Next

                GetRequestTemplateLocations.Add(lDto)
            End If
        Next
    End Function
    ''' <summary>
    ''' Lists every RndvLoType row in the order the query returns them, copying only ID and
    ''' Description; no locations are attached.
    ''' </summary>
    Public Function GetLocationTypesForTaskKeys() As List(Of LocationTypeForTaskKeysDTO) Implements ILocationLinks.GetLocationTypesForTaskKeys
        GetLocationTypesForTaskKeys = New List(Of LocationTypeForTaskKeysDTO)

        For Each locationType As RndvLoType In Session.Context.RndvLoType
            Dim lLocationTypeDto As New LocationTypeForTaskKeysDTO
            lLocationTypeDto.ID = locationType.LO_TYPE
            lLocationTypeDto.Description = locationType.DESCRIPTION

            GetLocationTypesForTaskKeys.Add(lLocationTypeDto)
        Next
    End Function
    ''' <summary>
    ''' Sample links are keyed by SC alone, with no version, and come back in SEQUENCE order with
    ''' all locations of each type attached.
    ''' </summary>
    Public Function GetSampleLocations(aSampleId As Decimal?) As List(Of LocationTypeDTO) Implements ILocationLinks.GetSampleLocations
        GetSampleLocations = New List(Of LocationTypeDTO)

        Dim dbLocations As List(Of RndvScLo) = (From sclo In Session.Context.RndvScLo _
                                          Where sclo.SC = aSampleId _
                                          Select sclo).OrderBy(Function(sclo) sclo.SEQUENCE).ToList

        For Each scLo As RndvScLo In dbLocations
            If scLo IsNot Nothing Then
                Dim lDto As LocationTypeDTO = CustomMapper.RndvScLo_DtoCompiled.Invoke(scLo)

                lDto.Locations = New List(Of LocationHeaderDTO)

                Dim lValues As List(Of RndvLo) = (From lo In Session.Context.RndvLo _
                                          Where lo.LO_TYPE = scLo.LO_TYPE Select lo).ToList

                For Each lValue As RndvLo In lValues
                    Dim locationHeader As LocationHeaderDTO = CustomMapper.RndvLo_DtoCompiled.Invoke(lValue)
                    lDto.Locations.Add(locationHeader)
                Next

                GetSampleLocations.Add(lDto)
            End If
        Next
    End Function
    ''' <summary>
    ''' Same as GetSampleLocations, but reads RndvRqLo rows keyed by RQ.
    ''' </summary>
    Public Function GetRequestLocations(aRequestId As Decimal?) As List(Of LocationTypeDTO) Implements ILocationLinks.GetRequestLocations
        GetRequestLocations = New List(Of LocationTypeDTO)

        Dim dbLocations As List(Of RndvRqLo) = (From rqlo In Session.Context.RndvRqLo _
                                          Where rqlo.RQ = aRequestId _
                                          Select rqlo).OrderBy(Function(rqlo) rqlo.SEQUENCE).ToList

        For Each rqLo As RndvRqLo In dbLocations
            If rqLo IsNot Nothing Then
                Dim lDto As LocationTypeDTO = CustomMapper.RndvRqLo_DtoCompiled.Invoke(rqLo)
                lDto.Locations = New List(Of LocationHeaderDTO)

                Dim lValues As List(Of RndvLo) = (From lo In Session.Context.RndvLo _
                                          Where lo.LO_TYPE = rqLo.LO_TYPE Select lo).ToList

                For Each lValue As RndvLo In lValues
                    Dim locationHeader As LocationHeaderDTO = CustomMapper.RndvLo_DtoCompiled.Invoke(lValue)
                    lDto.Locations.Add(locationHeader)
                Next

                GetRequestLocations.Add(lDto)
            End If
        Next
    End Function
    ''' <summary>
    ''' Forwards with ObjectType.Sample; the parent version keeps its default, because sample rows
    ''' are looked up without a version.
    ''' </summary>
    Public Sub UpdateSamplesLocations(aNewLocationTypes As List(Of LocationTypeDTO), aOldLocationTypes As List(Of LocationTypeDTO), aParentId As Decimal?) Implements ILocationLinks.UpdateSamplesLocations
        Update(aNewLocationTypes, aOldLocationTypes, ObjectType.Sample, aParentId)
    End Sub

    ''' <summary>
    ''' Turns each RndvRtLo of the template into a DTO carrying all locations of its type, drops the
    ''' links that the context keys reject, then adds one RndvRqLo per remaining link. Sequences are
    ''' renumbered from 1 in template order, so template sequences 2, 5 and 9 with the 5 filtered
    ''' out become 1 and 2.
    ''' </summary>
    Friend Function PopulateLocationsFor(aOperationalObject As RequestRecord, aConfigurationalObject As RequestTemplateRecord, Optional aContext As List(Of ContextKeyDTO) = Nothing) As IEnumerable(Of LocationTypeDTO)
        Dim locationsToAssign As New List(Of LocationTypeDTO)

        ' The navigation collection gives no set order, which is why the loop below sorts by
        ' Sequence.
        Dim reqLocations As List(Of RndvRtLo) = aConfigurationalObject.RndvRtLo.ToList
        For Each locationType As RndvRtLo In reqLocations
            Dim lLocation As New LocationTypeDTO
            CustomMapper.Map(locationType, lLocation)

            ' The filter needs these choices to find the short description of the selected
            ' location.
            lLocation.Locations = Locations.GetLocations(lLocation.ID).ToList

            locationsToAssign.Add(lLocation)
        Next

        Dim lLocationsToPopulate As List(Of LocationTypeDTO) = GetPpKeyFilteredLocations(locationsToAssign, aContext)

        Dim lCreatedLocations As New List(Of LocationTypeDTO)
        Dim seq As Integer = 1
        ' Sorting before renumbering closes the gaps left by filtered links, and the original
        ' relative order is kept.
        For Each location As LocationTypeDTO In lLocationsToPopulate.OrderBy(Function(x) x.Sequence)
            ' Writes into the DTO itself, so the filtered list also carries the new numbers.
            location.Sequence = seq
            Dim resLocation As LocationTypeDTO = AddLocationToDbSet(location, aOperationalObject)
            lCreatedLocations.Add(resLocation)
            seq += 1
        Next

        Return lCreatedLocations
    End Function
    ''' <summary>
    ''' Same steps as the request overload, reading RndvStLo from the sample type and adding
    ''' RndvScLo rows to the sample.
    ''' </summary>
    Friend Function PopulateLocationsFor(aOperationalObject As SampleSequenceRecord, aConfigurationalObject As SampleTypeRecord, Optional aContext As List(Of ContextKeyDTO) = Nothing) As IEnumerable(Of LocationTypeDTO)
        Dim locationsToAssign As New List(Of LocationTypeDTO)

        Dim sampleLocations As List(Of RndvStLo) = aConfigurationalObject.RndvStLo.ToList
        For Each locationType As RndvStLo In sampleLocations
            Dim lLocation As New LocationTypeDTO
            CustomMapper.Map(locationType, lLocation)

            lLocation.Locations = Locations.GetLocations(lLocation.ID).ToList

            locationsToAssign.Add(lLocation)
        Next

        Dim lLocationsToPopulate As List(Of LocationTypeDTO) = GetPpKeyFilteredLocations(locationsToAssign, aContext)

        Dim lCreatedLocations As New List(Of LocationTypeDTO)
        Dim seq As Integer = 1
        For Each location As LocationTypeDTO In lLocationsToPopulate.OrderBy(Function(x) x.Sequence)
            location.Sequence = seq
            Dim resLocation As LocationTypeDTO = AddLocationToDbSet(location, aOperationalObject)
            lCreatedLocations.Add(resLocation)
            seq += 1
        Next

        Return lCreatedLocations
    End Function

    ''' <summary>
    ''' Implementation of Location filter at PLC level
    ''' </summary>
    Friend Function GetPpKeyFilteredLocations(aLocationsToAssign As List(Of LocationTypeDTO), aContext As List(Of ContextKeyDTO)) As List(Of LocationTypeDTO)

        ' With no context, the same list instance is returned, not a copy.
        Dim filteredLocations As List(Of LocationTypeDTO)
        If aContext IsNot Nothing Then
            filteredLocations = New List(Of LocationTypeDTO)
            For Each lLocationType As LocationTypeDTO In aLocationsToAssign
                ' A link passes unchanged unless a Location-type context key has a Key equal to
                ' the link's ID; ID must have a value, or .Value throws.
                If aContext.Any(Function(x) x.Key.HasValue AndAlso x.Key.Value = lLocationType.ID.Value AndAlso x.KeyType = ContextKeyType.Location) Then
                    ' Single throws if two Location keys share this Key.
                    Dim singleContextKey As ContextKeyDTO = aContext.Single(Function(x) If(x.Key, Decimal.Zero) = lLocationType.ID.Value AndAlso x.KeyType = ContextKeyType.Location)
                    Dim lLocationName As String = ""
                    ' Value holds the selected location's ID as text, and empty means 0. If no
                    ' location has that ID, the name stays empty. Two locations with the same ID
                    ' make SingleOrDefault throw.
                    Dim lLocation = lLocationType.Locations.SingleOrDefault(Function(x) x.ID = If(String.IsNullOrEmpty(lLocationType.Value), 0, CDec(lLocationType.Value)))
                    If lLocation IsNot Nothing Then lLocationName = lLocation.ShortDescription
                    ' Kept only when the key's Value is non-empty and String.Compare, which is
                    ' culture-sensitive and case-sensitive, finds it equal to the short
                    ' description. Example: link type 7 with Value "12", location 12 described
                    ' "Lab A"; a key {7, Location, "Lab A"} keeps the link, while "Lab B" or an
                    ' empty Value drops it.
                    If String.IsNullOrEmpty(singleContextKey.Value) = False AndAlso String.Compare(lLocationName, singleContextKey.Value) = 0 Then filteredLocations.Add(lLocationType)
                Else
                    filteredLocations.Add(lLocationType)
                End If
            Next

        Else
            filteredLocations = aLocationsToAssign
        End If
        Return filteredLocations
    End Function


    ''' <summary>
    ''' Compares the whole new and old lists with the shared comparer and calls Save only if it
    ''' reports a difference, so an unchanged list touches no rows. aParentVersion matters only for
    ''' sample types and request templates.
    ''' </summary>
    Friend Sub Update(aNewLocationTypes As List(Of LocationTypeDTO), aOldLocationTypes As List(Of LocationTypeDTO), aParentType As ObjectType, aParentId As Decimal?, Optional aParentVersion As Decimal? = -1) Implements ILocationLinks.Update
        'whether or not there were any changes in locations
        Dim lChangeLog = CompareObjectsUtils.GetObjectComparer().Compare(aNewLocationTypes, aOldLocationTypes)

        If lChangeLog.Differences.Any Then
            Save(aNewLocationTypes, aOldLocationTypes, aParentId, aParentVersion, aParentType)
        End If
    End Sub
    ''' <summary>
    ''' Every source row is read untracked, gets the destination SC and is added through AddFast as
    ''' a new row; the source rows stay as they are. Sequences are kept as they are, not renumbered.
    ''' Each returned DTO carries every location of its type.
    ''' </summary>
    Friend Function CopySampleLocations(aSourceSampleId As Decimal, aDestinationSampleId As Decimal) As IEnumerable(Of LocationTypeDTO)
        Dim locationsToAssign As New List(Of LocationTypeDTO)
        Dim reqLocations As IQueryable(Of RndvScLo) = From lLocation In Session.Context.RndvScLo.AsNoTracking _
                                                      Where lLocation.SC = aSourceSampleId
        For Each dbLocation As RndvScLo In reqLocations.ToList
            dbLocation.SC = aDestinationSampleId
            Session.Context.RndvScLo.AddFast(Session.Context, dbLocation)
            Dim lLocation As New LocationTypeDTO
            CustomMapper.Map(dbLocation, lLocation)

            lLocation.Locations = Locations.GetLocations(lLocation.ID).ToList
            locationsToAssign.Add(lLocation)
        Next
        Return locationsToAssign
    End Function
    Friend Function CopyRequestLocations(aSourceRequestId As Decimal, aDestinationRequestId As Decimal) As IEnumerable(Of LocationTypeDTO)
        Dim locationsToAssign As New List(Of LocationTypeDTO)
        Dim reqLocations As IQueryable(Of RndvRqLo) = From lLocation In Session.Context.RndvRqLo.AsNoTracking _
                                                      Where lLocation.RQ = aSourceRequestId
        ' Same as CopySampleLocations: each untracked source row gets the destination RQ and is
        ' added through AddFast as a new row. Sequences are kept as they are.
        For Each dbLocation As RndvRqLo In reqLocations.ToList
            dbLocation.RQ = aDestinationRequestId
            Session.Context.RndvRqLo.AddFast(Session.Context, dbLocation)
            Dim lLocation As New LocationTypeDTO
            CustomMapper.Map(dbLocation, lLocation)

            lLocation.Locations = Locations.GetLocations(lLocation.ID).ToList
            locationsToAssign.Add(lLocation)
        Next

        Return locationsToAssign
    End Function
    Friend Function AddSampleLocations(aSample As SampleSequenceRecord, aSampleTemplate As SampleTypeRecord, aContext As List(Of ContextKeyDTO)) As IEnumerable(Of LocationTypeDTO)
        Return PopulateLocationsFor(aSample, aSampleTemplate, aContext)
    End Function
    Friend Function AddRequestLocations(aRequestId As Decimal, lRequestTemplate As RequestTemplateRecord, Optional aContext As List(Of ContextKeyDTO) = Nothing) As IEnumerable(Of LocationTypeDTO)
        Dim lRequest As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)
        Return PopulateLocationsFor(lRequest, lRequestTemplate, aContext)
    End Function
    ''' <summary>
    ''' Works in two passes. First, each new DTO is paired with an old DTO of the same ID and
    ''' Sequence, and its row is looked up by parent key, type and sequence: a missing row is added,
    ''' and a found row is updated. Paired old DTOs are taken out of the caller's old list, so the
    ''' second pass deletes what is left. Example: old (3,1),(4,2) and new (3,1),(5,2) update (3,1)
    ''' if it differs, add (5,2) and remove (4,2).
    ''' </summary>
    Private Sub Save(aNewLocationTypes As List(Of LocationTypeDTO), aOldLocationTypes As List(Of LocationTypeDTO), aParentId As Decimal, aParentVersion As Decimal, aParentType As ObjectType)
        'if new collections is blank - we need to create a new list else loop is skipped and old list members are not deleted
        If aNewLocationTypes Is Nothing Then aNewLocationTypes = New List(Of LocationTypeDTO)
        'if old collections is blank - we need to create a new list else Item is skipped is not added
        If aOldLocationTypes Is Nothing Then aOldLocationTypes = New List(Of LocationTypeDTO)

        For Each newLocationType As LocationTypeDTO In aNewLocationTypes
            ' Every DTO in both lists needs an ID, or ID.Value throws.
            Dim oldLocationType As LocationTypeDTO = aOldLocationTypes.FirstOrDefault(Function(x) x.ID.Value = newLocationType.ID.Value AndAlso x.Sequence = newLocationType.Sequence)

            ' An ObjectType outside these four cases does nothing in either pass.
            Select Case aParentType
                Case ObjectType.SampleType
                    Dim newSampleTypeLocation As RndvStLo = Session.Context.RndvStLo.FindFast(Session.Context, aParentId, aParentVersion, newLocationType.ID, newLocationType.Sequence)
                    If newSampleTypeLocation Is Nothing Then
                        AddSampleTypeLocation(aParentId, aParentVersion, newLocationType)
                    Else
                        UpdateSampleTypeLocation(newLocationType, oldLocationType, newSampleTypeLocation)
                    End If

                Case ObjectType.RequestTemplate
                    Dim newRqTypeLocation As RndvRtLo = Session.Context.RndvRtLo.FindFast(Session.Context, aParentId, aParentVersion, newLocationType.ID, newLocationType.Sequence)
                    If newRqTypeLocation Is Nothing Then
                        AddRequestTemplateLocation(aParentId, aParentVersion, newLocationType)
                    Else
                        UpdateRequestTemplateLocation(newLocationType, oldLocationType, newRqTypeLocation)
                    End If

                Case ObjectType.Sample
                    ' Sample and request rows are found without a version, unlike the two template
                    ' cases above.
                    Dim newSampleLocation As RndvScLo = Session.Context.RndvScLo.FindFast(Session.Context, aParentId, newLocationType.ID, newLocationType.Sequence)
                    If newSampleLocation Is Nothing Then
                        AddSampleLocation(aParentId, newLocationType)
                    Else
                        UpdateSampleLocation(newLocationType, oldLocationType, newSampleLocation)
                    End If

                Case ObjectType.Request
                    Dim newRequestLocation As RndvRqLo = Session.Context.RndvRqLo.FindFast(Session.Context, aParentId, newLocationType.ID, newLocationType.Sequence)
                    If newRequestLocation Is Nothing Then
                        AddRequestLocation(aParentId, newLocationType)
                    Else
                        UpdateRequestLocation(newLocationType, oldLocationType, newRequestLocation)
                    End If

            End Select

            'Match Old Property with new porperty, so that it is avaible for deletion if not in new collection
            If oldLocationType IsNot Nothing Then aOldLocationTypes.Remove(oldLocationType)
        Next

        ' These are the old links with no same-ID, same-sequence match in the new list.
        For Each locationType As LocationTypeDTO In aOldLocationTypes
            Select Case aParentType
                Case ObjectType.SampleType
                    RemoveSampleTypeLocation(aParentId, aParentVersion, locationType)
                Case ObjectType.RequestTemplate
                    RemoveRequestTypeLocation(aParentId, aParentVersion, locationType)
                Case ObjectType.Sample
                    RemoveSampleLocation(aParentId, locationType)
                Case ObjectType.Request
                    RemoveRequestLocation(aParentId, locationType)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' WHAT and its audit description are set before Remove, so the entity carries the deletion
    ''' marker when it leaves the set. A row that is not found is skipped.
    ''' </summary>
    Private Sub RemoveSampleTypeLocation(aParentId As Decimal, aParentVersion As Decimal, aOldLocationType As LocationTypeDTO)
        Dim lSampleTypeLocation As RndvStLo = Session.Context.RndvStLo.FindFast(Session.Context, aParentId, aParentVersion, aOldLocationType.ID, aOldLocationType.Sequence)
        If lSampleTypeLocation IsNot Nothing Then
            lSampleTypeLocation.WHAT = What.ObjectDeleted.ToString

            Call lSampleTypeLocation.SetAuditWhatDescription(lSampleTypeLocation.WHAT, Session)
            Session.Context.RndvStLo.Remove(lSampleTypeLocation)
        End If
    End Sub

    ''' <summary>
    ''' Same as RemoveSampleTypeLocation, for RndvRtLo rows keyed by template and version.
    ''' </summary>
    Private Sub RemoveRequestTypeLocation(aParentId As Decimal, aParentVersion As Decimal, aOldLocationType As LocationTypeDTO)
        Dim lRequestTypeLocation As RndvRtLo = Session.Context.RndvRtLo.FindFast(Session.Context, aParentId, aParentVersion, aOldLocationType.ID, aOldLocationType.Sequence)
        If lRequestTypeLocation IsNot Nothing Then
            lRequestTypeLocation.WHAT = What.ObjectDeleted.ToString

            Call lRequestTypeLocation.SetAuditWhatDescription(lRequestTypeLocation.WHAT, Session)
            Session.Context.RndvRtLo.Remove(lRequestTypeLocation)
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for RndvScLo, found by sample, type and sequence without a version.
    ''' </summary>
    Private Sub RemoveSampleLocation(aParentId As Decimal, aOldLocationType As LocationTypeDTO)
        Dim lSampleLocation As RndvScLo = Session.Context.RndvScLo.FindFast(Session.Context, aParentId, aOldLocationType.ID, aOldLocationType.Sequence)
        If lSampleLocation IsNot Nothing Then
            lSampleLocation.WHAT = What.ObjectDeleted.ToString

            Call lSampleLocation.SetAuditWhatDescription(lSampleLocation.WHAT, Session)
            Session.Context.RndvScLo.Remove(lSampleLocation)
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for RndvRqLo, but WHAT comes from GetDescription rather than ToString, so its
    ''' text can differ from the other three removals.
    ''' </summary>
    Private Sub RemoveRequestLocation(aParentId As Decimal, aOldLocationType As LocationTypeDTO)
        Dim lRequestLocation As RndvRqLo = Session.Context.RndvRqLo.FindFast(Session.Context, aParentId, aOldLocationType.ID, aOldLocationType.Sequence)
        If lRequestLocation IsNot Nothing Then
            lRequestLocation.WHAT = What.ObjectDeleted.GetDescription

            Call lRequestLocation.SetAuditWhatDescription(lRequestLocation.WHAT, Session)
            Session.Context.RndvRqLo.Remove(lRequestLocation)
        End If
    End Sub

    ''' <summary>
    ''' Compares the new DTO with the matched old DTO. When no old DTO matched, it compares with a
    ''' DTO rebuilt from the database row, including all locations of its type. Any difference
    ''' rewrites LO and marks WHAT modified; type and sequence are part of the lookup key and are
    ''' never changed here.
    ''' </summary>
    Private Sub UpdateRequestTemplateLocation(aNewLocationType As LocationTypeDTO, aOldLocationType As LocationTypeDTO, aItemFromDb As RndvRtLo)
        Dim compareLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(LocationTypeDTO))

        Dim lExistingLocationType As New LocationTypeDTO
        If aOldLocationType IsNot Nothing Then
            lExistingLocationType = aOldLocationType
        Else
            CustomMapper.Map(aItemFromDb, lExistingLocationType)
            lExistingLocationType.Locations = Locations.GetLocations(lExistingLocationType.ID).ToList
        End If

        Dim lChangeLog = compareLogic.Compare(aNewLocationType, lExistingLocationType)
        If lChangeLog.Differences.Any Then
            ' Empty Value gives 0, and "15" gives 15, parsed with the invariant culture. LO is
            ' written even when the difference lay in another field.
            aItemFromDb.LO = If(String.IsNullOrEmpty(aNewLocationType.Value), 0, Convert.ToDecimal(aNewLocationType.Value, CultureInfo.InvariantCulture))
            aItemFromDb.WHAT = What.ObjectModified.ToString
        End If
    End Sub
    ''' <summary>
    ''' Same logic as UpdateRequestTemplateLocation, for a sample type row.
    ''' </summary>
    Private Sub UpdateSampleTypeLocation(aNewLocationType As LocationTypeDTO, aOldLocationType As LocationTypeDTO, aItemFromDb As RndvStLo)
        Dim compareLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(LocationTypeDTO))

        Dim lExistingLocationType As New LocationTypeDTO
        If aOldLocationType IsNot Nothing Then
            lExistingLocationType = aOldLocationType
        Else
            CustomMapper.Map(aItemFromDb, lExistingLocationType)
            lExistingLocationType.Locations = Locations.GetLocations(lExistingLocationType.ID).ToList
        End If

        Dim lChangeLog = compareLogic.Compare(aNewLocationType, lExistingLocationType)
        If lChangeLog.Differences.Any Then
            aItemFromDb.LO = If(String.IsNullOrEmpty(aNewLocationType.Value), 0, Convert.ToDecimal(aNewLocationType.Value, CultureInfo.InvariantCulture))
            aItemFromDb.WHAT = What.ObjectModified.ToString
        End If
    End Sub
    ''' <summary>
    ''' Same logic as UpdateRequestTemplateLocation, for a sample row.
    ''' </summary>
    Private Sub UpdateSampleLocation(aNewLocationType As LocationTypeDTO, aOldLocationType As LocationTypeDTO, aItemFromDb As RndvScLo)
        Dim compareLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(LocationTypeDTO))

        Dim lExistingLocationType As New LocationTypeDTO
        If aOldLocationType IsNot Nothing Then
            lExistingLocationType = aOldLocationType
        Else
            CustomMapper.Map(aItemFromDb, lExistingLocationType)
            lExistingLocationType.Locations = Locations.GetLocations(lExistingLocationType.ID).ToList
        End If

        Dim lChangeLog = compareLogic.Compare(aNewLocationType, lExistingLocationType)
        If lChangeLog.Differences.Any Then
            aItemFromDb.LO = If(String.IsNullOrEmpty(aNewLocationType.Value), 0, Convert.ToDecimal(aNewLocationType.Value, CultureInfo.InvariantCulture))
            aItemFromDb.WHAT = What.ObjectModified.ToString
        End If
    End Sub
    ''' <summary>
    ''' Same logic as UpdateRequestTemplateLocation, for a request row.
    ''' </summary>
    Private Sub UpdateRequestLocation(aNewLocationType As LocationTypeDTO, aOldLocationType As LocationTypeDTO, aItemFromDb As RndvRqLo)
        Dim compareLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(LocationTypeDTO))

        Dim lExistingLocationType As New LocationTypeDTO
        If aOldLocationType IsNot Nothing Then
            lExistingLocationType = aOldLocationType
        Else
            CustomMapper.Map(aItemFromDb, lExistingLocationType)
            lExistingLocationType.Locations = Locations.GetLocations(lExistingLocationType.ID).ToList
        End If

        Dim lChangeLog = compareLogic.Compare(aNewLocationType, lExistingLocationType)
        If lChangeLog.Differences.Any Then
            aItemFromDb.LO = If(String.IsNullOrEmpty(aNewLocationType.Value), 0, Convert.ToDecimal(aNewLocationType.Value, CultureInfo.InvariantCulture))
            aItemFromDb.WHAT = What.ObjectModified.ToString
        End If
    End Sub

    ''' <summary>
    ''' Builds a new template link from the DTO, where empty Value stores LO 0. The whole RndvLoType
    ''' set is read into memory to find the matching type; no match leaves it Nothing, and duplicate
    ''' types make SingleOrDefault throw.
    ''' </summary>
    Private Sub AddRequestTemplateLocation(aParentId As Decimal, aParentVersion As Decimal, aNewLocationType As LocationTypeDTO)
        Dim lDto As LocationTypeDTO = aNewLocationType
        Dim lDbUowRt As RndvRtLo = New RndvRtLo With {.RT = aParentId, .VERSION = aParentVersion, .LO_TYPE = lDto.ID,
                                                 .SEQUENCE = lDto.Sequence,
                                                 .LO = If(String.IsNullOrEmpty(lDto.Value), 0, Convert.ToDecimal(lDto.Value, CultureInfo.InvariantCulture)),
                                                 .RndvLoType = Session.Context.RndvLoType.ToList.SingleOrDefault(Function(locType) locType.LO_TYPE = lDto.ID.Value)}

        lDbUowRt.WHAT = What.ObjectCreated.ToString

        Session.Context.RndvRtLo.AddFast(Session.Context, lDbUowRt)
    End Sub
    ''' <summary>
    ''' Same as AddRequestTemplateLocation, keyed by sample type and version.
    ''' </summary>
    Private Sub AddSampleTypeLocation(aParentId As Decimal, aParentVersion As Decimal, aNewLocationType As LocationTypeDTO)
        Dim lDto As LocationTypeDTO = aNewLocationType
        Dim lDbUowSt As RndvStLo = New RndvStLo With {.ST = aParentId, .VERSION = aParentVersion, .LO_TYPE = lDto.ID,
                                                 .SEQUENCE = lDto.Sequence,
                                                 .LO = If(String.IsNullOrEmpty(lDto.Value), 0, Convert.ToDecimal(lDto.Value, CultureInfo.InvariantCulture)),
                                                 .RndvLoType = Session.Context.RndvLoType.ToList.SingleOrDefault(Function(locType) locType.LO_TYPE = lDto.ID.Value)}

        lDbUowSt.WHAT = What.ObjectCreated.ToString

        Session.Context.RndvStLo.AddFast(Session.Context, lDbUowSt)
    End Sub

    ''' <summary>
    ''' Same construction for a sample link, which has no version column.
    ''' </summary>
    Private Sub AddSampleLocation(aParentId As Decimal, aNewLocationType As LocationTypeDTO)
        Dim lDto As LocationTypeDTO = aNewLocationType
        Dim lDbUowSc As RndvScLo = New RndvScLo With {.SC = aParentId, .LO_TYPE = lDto.ID,
                                                 .SEQUENCE = lDto.Sequence,
                                                 .LO = If(String.IsNullOrEmpty(lDto.Value), 0, Convert.ToDecimal(lDto.Value, CultureInfo.InvariantCulture)),
                                                 .RndvLoType = Session.Context.RndvLoType.ToList.SingleOrDefault(Function(locType) locType.LO_TYPE = lDto.ID.Value)}

        lDbUowSc.WHAT = What.ObjectCreated.ToString

        Session.Context.RndvScLo.AddFast(Session.Context, lDbUowSc)
    End Sub

    ''' <summary>
    ''' Same construction for a request link, keyed by RQ only.
    ''' </summary>
    Private Sub AddRequestLocation(aParentId As Decimal, aNewLocationType As LocationTypeDTO)

        Dim lDto As LocationTypeDTO = aNewLocationType
        Dim lDbUowRq As RndvRqLo = New RndvRqLo With {.RQ = aParentId, .LO_TYPE = lDto.ID,
                                                 .SEQUENCE = lDto.Sequence,
                                                 .LO = If(String.IsNullOrEmpty(lDto.Value), 0, Convert.ToDecimal(lDto.Value, CultureInfo.InvariantCulture)),
                                                 .RndvLoType = Session.Context.RndvLoType.ToList.SingleOrDefault(Function(locType) locType.LO_TYPE = lDto.ID.Value)}

        lDbUowRq.WHAT = What.ObjectCreated.ToString

        Session.Context.RndvRqLo.AddFast(Session.Context, lDbUowRq)
    End Sub

    ''' <summary>
    ''' Adds one request link whose WHAT is the RequestLocationCreated description, not the
    ''' ObjectCreated text used by Save. The type is attached after AddFast through FindFast on
    ''' LO_TYPE, so the DTO mapped back from the new entity can carry the type's data. No location
    ''' list is loaded into the returned DTO.
    ''' </summary>
    Protected Overloads Function AddLocationToDbSet(aLocationToBeAssigned As LocationTypeDTO, aOperationalObject As RequestRecord) As LocationTypeDTO

        Dim locationToOU As New RndvRqLo With {.RQ = aOperationalObject.RQ,
                                               .WHAT = What.RequestLocationCreated.GetDescription}

        locationToOU.LO_TYPE = aLocationToBeAssigned.ID
        locationToOU.LO = If(String.IsNullOrEmpty(aLocationToBeAssigned.Value), 0, Convert.ToDecimal(aLocationToBeAssigned.Value, CultureInfo.InvariantCulture))
        locationToOU.SEQUENCE = aLocationToBeAssigned.Sequence

        Session.Context.RndvRqLo.AddFast(Session.Context, locationToOU)
        locationToOU.RndvLoType = Session.Context.RndvLoType.FindFast(Session.Context, locationToOU.LO_TYPE)

        Dim resRqLoToSaveDto As New LocationTypeDTO
        CustomMapper.Map(locationToOU, resRqLoToSaveDto)

        Return resRqLoToSaveDto
    End Function

    ''' <summary>
    ''' Same steps for a sample link, with WHAT from SampleLocationCreated.
    ''' </summary>
    Protected Overloads Function AddLocationToDbSet(aLocationToBeAssigned As LocationTypeDTO, aOperationalObject As SampleSequenceRecord) As LocationTypeDTO

        Dim locationToOU As New RndvScLo With {.SC = aOperationalObject.SC,
                                               .WHAT = What.SampleLocationCreated.GetDescription}

        locationToOU.LO_TYPE = aLocationToBeAssigned.ID
        locationToOU.LO = If(String.IsNullOrEmpty(aLocationToBeAssigned.Value), 0, Convert.ToDecimal(aLocationToBeAssigned.Value, CultureInfo.InvariantCulture))
        locationToOU.SEQUENCE = aLocationToBeAssigned.Sequence

        Session.Context.RndvScLo.AddFast(Session.Context, locationToOU)
        locationToOU.RndvLoType = Session.Context.RndvLoType.FindFast(Session.Context, locationToOU.LO_TYPE)

        Dim resScLoToSaveDto As New LocationTypeDTO
        CustomMapper.Map(locationToOU, resScLoToSaveDto)

        Return resScLoToSaveDto
    End Function

End Class
End Namespace
