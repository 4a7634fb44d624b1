' Reads and writes location records (RndvLo) and their allergen links (RndvLoAl) through the
' session's context, converting between entities and LocationFullDTO or LocationHeaderDTO with
' CustomMapper. Reads go through the private GetFull(entity), which adds translations, localizable
' properties and, for location types 1000000D and 1000002D, the sorted allergen list.
' UpdateLocation compares a new DTO against an old one and, for each changed area, updates or
' inserts the header row, updates translations and syncs allergen links. After each of those steps
' it re-stamps TRANSFERRED and LAST_MODIFIED. No SaveChanges call is made here, so the caller
' persists the changes.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Component
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Location
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.EF.Resources.BusinessLayer
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects
Namespace Location
    Public Class Location : Inherits BusinessObject : Implements ILocation

        ''' <summary>
        ''' The session passed in supplies the EF context that every query below uses.
        ''' </summary>
        Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Private ReadOnly Property Attributes As LocationAttributes
            Get
                If mLocationAttributes Is Nothing Then
                    mLocationAttributes = New LocationAttributes(Session)
                End If
                Return mLocationAttributes
            End Get
        End Property

        Private Property mLocationAttributes As LocationAttributes


        ''' <summary>
        ''' Resolved lazily from a BelmebexIoCContainer built on this session and then cached, so
        ''' GetAllergens reuses one IAllergen for all its lookups.
        ''' </summary>
        Private ReadOnly Property Allergen As IAllergen
            Get
                If mAllergen Is Nothing Then
                    mAllergen = (New BelmebexIoCContainer(Me.Session)).Instance.Allergen
                End If
                Return mAllergen
            End Get
        End Property

        Private Property mAllergen As IAllergen

        ''' <summary>
        ''' Builds a blank location from the Location object defaults: the default lifecycle
        ''' (DEF_LC), its transition out of status 1000006D, that status's flags and the active
        ''' lifecycle row. Each lookup must return a row, since its result is dereferenced without a
        ''' check. LO is 0, which UpdateLocation treats as a new record.
        ''' </summary>
        Friend Function GetEmpty() As LocationFullDTO Implements ILocation.GetEmpty
            Dim empty As New LocationFullDTO
            Dim resultEntity = New RndvLo
            Dim DefaultObject = (From lDef In Me.Session.Context.RndvObjects
                                 Where lDef.OBJECT = ObjectType.Location
                                 Select lDef).FirstOrDefault
            Dim LifeCycleTransition = (From lSs In Me.Session.Context.RndvLcTr
                                       Where lSs.LC = DefaultObject.DEF_LC AndAlso lSs.SS_FROM = 1000006D
                                       Select lSs).FirstOrDefault
            Dim DefaultStatus = (From lFlags In Me.Session.Context.RndvSs
                                 Where lFlags.SS = LifeCycleTransition.SS_FROM
                                 Select lFlags).FirstOrDefault
            Dim DefaultLifeCycle = (From lLifeCycle In Me.Session.Context.RndvLc
                                    Where lLifeCycle.LC = DefaultObject.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True
                                    Select lLifeCycle).FirstOrDefault

            resultEntity.LO = 0
            ' The timezone defaults to the server's local zone id.
            resultEntity.TIMEZONE = TimeZoneInfo.Local.Id.ToString()
            resultEntity.ACTIVE = DefaultStatus.ACTIVE
            resultEntity.ALLOW_MODIFY = DefaultStatus.ALLOW_MODIFY
            resultEntity.SS = DefaultStatus.SS
            resultEntity.LC = DefaultObject.DEF_LC
            resultEntity.LC_VERSION = DefaultLifeCycle.VERSION
            resultEntity.LOG_HS = DefaultObject.LOG_HS

            Call CustomMapper.Map(resultEntity, empty)
            ' LifeCycleDescription is set after mapping because it comes from the lifecycle row,
            ' not from the entity.
            empty.LifeCycleDescription = DefaultLifeCycle.DESCRIPTION
            Return empty
        End Function

        Friend Function GetFull(aId As Decimal) As LocationFullDTO Implements ILocation.GetFull
            ' Returns Nothing when no row has this id; see the private GetFull.
            Dim y = Me.Session.Context.RndvLo.Where(Function(x) x.LO = aId).FirstOrDefault

            Return Me.GetFull(y)
        End Function

        Friend Function GetFull(aShortDescription As String) As LocationFullDTO Implements ILocation.GetFull
            ' Takes the first row with this exact SHORT_DESC and returns Nothing if none matches.
            Dim y = Me.Session.Context.RndvLo.Where(Function(x) x.SHORT_DESC = aShortDescription).FirstOrDefault

            Return Me.GetFull(y)
        End Function

        ''' <summary>
        ''' An ID of 0 on aNewLocation means insert: the location gets a new sequence ID, and
        ''' translations and allergens are written even without differences. A copy takes the same
        ''' path: aOldLocation carries the source's nonzero ID, so UpdateLocationRecord inserts with
        ''' a LocationCopied audit.
        ''' </summary>
        Friend Sub UpdateLocation(aNewLocation As LocationFullDTO, aOldLocation As LocationFullDTO) _
                Implements ILocation.UpdateLocation

            Dim updateTranslations As Boolean = False

            Dim locationCompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(LocationFullDTO))

            ' For example, ID 0 becomes the next RndvLo sequence value. That value now differs
            ' from aOldLocation.ID, so the compare below reports a difference and
            ' UpdateLocationRecord inserts the row.
            If aNewLocation.ID = 0 Then
                aNewLocation.ID = SequenceGenerator.GetSequence(Of RndvLo)()
                updateTranslations = True
            Else
                Dim oldLocationEntity = (From lLo In Me.Session.Context.RndvLo
                                         Where lLo.LO = aOldLocation.ID
                                         Select lLo).SingleOrDefault
                Dim newLocationDto = New LocationFullDTO
                Call CustomMapper.Map(oldLocationEntity, newLocationDto)
            End If

            ' One comparer, built for LocationFullDTO, is used for the whole DTO and separately
            ' for the Translations and Allergens collections, so each area is written only when it
            ' changed.
            Dim locationResult = locationCompareLogic.Compare(aNewLocation, aOldLocation)
            Dim changedTranslations = locationCompareLogic.Compare(aNewLocation.Translations,
                                                       aOldLocation.Translations).Differences.Any
            Dim changedAllergens = locationCompareLogic.Compare(aNewLocation.Allergens,
                                                                aOldLocation.Allergens).Differences.Any

            If locationResult.Differences.Any Then
                Me.UpdateLocationRecord(aNewLocation, locationResult, aOldLocation)
                ' Each write step re-stamps the header, which clears TRANSFERRED and refreshes
                ' LAST_MODIFIED.
                Call Me.UpdateLastModifiedAndTransferredProperties(aNewLocation)
            End If

            If changedTranslations OrElse updateTranslations Then
                Me.MultiLanguage.UpdateTranslations((aNewLocation))

                Call Me.UpdateLastModifiedAndTransferredProperties(aNewLocation)
            End If

            ' Only types 1000000D and 1000002D hold allergens, the same test GetFull uses when
            ' loading them. A Nothing result counts as false in both conditions below, so in that
            ' case neither branch runs.
            Dim lKeepsAllergens As Boolean? = aNewLocation.LocationType = 1000000D OrElse aNewLocation.LocationType = 1000002D
            If lKeepsAllergens AndAlso
                    (changedAllergens OrElse updateTranslations) Then
                ' For a new location the old list is replaced by an empty one, so every selected
                ' allergen is added. ToList passes copies, because UpdateAllergens removes matched
                ' items from the old list.
                Call UpdateAllergens((If(aNewLocation.Allergens IsNot Nothing, aNewLocation.Allergens.ToList, New List(Of AllergenDTO))),
                                     (If(aOldLocation.Allergens IsNot Nothing AndAlso Not updateTranslations, aOldLocation.Allergens.ToList,
                                        New List(Of AllergenDTO))),
                                     aNewLocation.ID)
                Call Me.UpdateLastModifiedAndTransferredProperties(aNewLocation)
            ElseIf aOldLocation.Allergens IsNot Nothing AndAlso aOldLocation.Allergens.Any AndAlso
                    Not updateTranslations AndAlso
                    Not lKeepsAllergens Then

                ' A location whose type holds no allergens drops every existing link: with an
                ' empty new list, UpdateAllergens removes all the old ones.
                Call UpdateAllergens(New List(Of AllergenDTO), aOldLocation.Allergens, aNewLocation.ID)
                Call Me.UpdateLastModifiedAndTransferredProperties(aNewLocation)
            End If
        End Sub

        Friend Function GetPlants() As IEnumerable(Of LocationHeaderDTO) Implements ILocation.GetPlants
            ' Plants are active locations of type 1000000D, ordered by short description.
            Return Me.GetLocationOfType(1000000D, Function(x) x.ShortDescription)
        End Function

        Friend Function GetFilteredPlants(aFilter As String, aSkip As Integer,
                                          aTake As Integer) As IEnumerable(Of LocationHeaderDTO) Implements ILocation.GetFilteredPlants
            ' A Nothing or empty filter becomes an empty string, which every Contains call
            ' matches, so then only paging applies.
            Dim Filter As String = If(String.IsNullOrEmpty(aFilter), "", aFilter).ToLower()

            ' Filtering and paging run in memory on the sorted sequence, because GetLocationOfType
            ' orders with a delegate.
            Return Me.GetLocationOfType(1000000D, Function(x) x.ShortDescription) _
                       .Where(Function(x) x.ShortDescription.ToLower().Contains(Filter) OrElse x.Description.ToLower().Contains(Filter)).Skip(
                           aSkip).Take(aTake)
        End Function

        Friend Function GetCompanies() As IQueryable(Of LocationHeaderDTO) Implements ILocation.GetCompanies
            ' Companies are active locations of type 1000001D, sorted by Description. AsQueryable
            ' only wraps the in-memory sequence.
            Return Me.GetLocationOfType(1000001D, Function(x) x.Description).AsQueryable
        End Function

        ''' <summary>
        ''' Loads the RndvLoAl links of one location and resolves each one through Allergen.GetFull,
        ''' one call per link, then sorts them by short description.
        ''' </summary>
        Friend Function GetAllergens(aParentId As Decimal) As List(Of AllergenDTO)
            Dim entities = Me.Session.Context.RndvLoAl.Where(Function(x) x.LO = aParentId).ToList
            Dim result As New List(Of AllergenDTO)

            For Each lAlergenEntity In entities
                Dim newLocation = Me.Allergen.GetFull(lAlergenEntity.[AL])
                result.Add(newLocation)
            Next

            Return result.OrderBy(Function(x) x.ShortDescription).ToList
        End Function

        ''' <summary>
        ''' Does nothing if the header row cannot be found by ID.
        ''' </summary>
        Private Sub UpdateLastModifiedAndTransferredProperties(aLocation As LocationFullDTO)

            'Update the location header's transferred and last_modified
            Dim entityRecord = Me.Session.Context.RndvLo.FindFast(Me.Session.Context, aLocation.ID)

            If entityRecord IsNot Nothing Then
                entityRecord.TRANSFERRED = NullableBool.False
                entityRecord.LAST_MODIFIED = System.DateTime.UtcNow
            End If
        End Sub

        ''' <summary>
        ''' Shared by both public GetFull overloads; a Nothing entity yields Nothing.
        ''' </summary>
        Private Function GetFull(aEntity As RndvLo) As LocationFullDTO

            Dim newLocationDto As LocationFullDTO

            If aEntity IsNot Nothing Then
                newLocationDto = New LocationFullDTO

                Call CustomMapper.Map(aEntity, newLocationDto)
                newLocationDto.Translations = Me.MultiLanguage.GetTranslations(newLocationDto)
                newLocationDto.LocalizableProperties = Me.MultiLanguage.GetProperties(newLocationDto)

                If newLocationDto.LocationType = 1000000D OrElse newLocationDto.LocationType = 1000002D Then
                    newLocationDto.Allergens = Me.GetAllergens(aEntity.LO)
                End If
            Else
                newLocationDto = Nothing
            End If

            Return newLocationDto
        End Function

        ''' <summary>
        ''' If no row has the new ID, the location is inserted instead of updated. A zero old ID
        ''' means a fresh create, and any other old ID means a copy of that location.
        ''' </summary>
        Private Sub UpdateLocationRecord(aNewLocationDTo As LocationFullDTO, aComparisonResult As ComparisonResult, aOldLocationDto As LocationFullDTO)

            Dim entityRecord = Me.Session.Context.RndvLo.FindFast(Me.Session.Context, aNewLocationDTo.ID)

            If entityRecord Is Nothing Then
                If aOldLocationDto.ID = 0 Then
                    Me.InsertLocation(aNewLocationDTo)
                Else
                    Me.InsertLocation(aNewLocationDTo, aOldLocationDto)
                End If
                Return
            End If

            'Mark the main location as changed
            entityRecord.TRANSFERRED = NullableBool.False
            entityRecord.LAST_MODIFIED = System.DateTime.UtcNow

            Me.UpdateLocationDTO(entityRecord, aComparisonResult)
        End Sub


        ''' <summary>
        ''' Writes to the entity, not to a DTO. The entity is mapped to a DTO, the comparison result
        ''' is applied to that DTO with SetObjectDifferenceOnly, and the DTO is mapped back onto the
        ''' tracked entity before WHAT is stamped LocationUpdated.
        ''' </summary>
        Private Sub UpdateLocationDTO(aLocationEntity As RndvLo, aComparisonResult As ComparisonResult)
            Dim locationDto = New LocationFullDTO

            Call CustomMapper.Map(aLocationEntity, locationDto)
            Call aComparisonResult.SetObjectDifferenceOnly(locationDto)
            Call CustomMapper.Map(locationDto, aLocationEntity)

            aLocationEntity.WHAT = What.LocationUpdated.ToString()
        End Sub

        ''' <summary>
        ''' Inserts a header row from aNewLocation. Passing aOldLocation records the row as a copy
        ''' of that location in the audit.
        ''' </summary>
        Private Sub InsertLocation(aNewLocation As LocationFullDTO, Optional aOldLocation As LocationFullDTO = Nothing)
            Dim newLocationEntity As New RndvLo
            Dim oldLocationEntity As New RndvLo

            Call CustomMapper.Map(aNewLocation, newLocationEntity)

            ' Short descriptions must be unique, ignoring case, among other LO values. The check
            ' runs before anything is added, so a duplicate throws a translated BusinessException
            ' and this method adds nothing.
            If (From lLo In Me.Session.Context.RndvLo
                Where lLo.SHORT_DESC.ToLower = newLocationEntity.SHORT_DESC.ToLower AndAlso
                    lLo.LO <> newLocationEntity.LO
                Select lLo).Any Then
                Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
            End If

            If aOldLocation Is Nothing Then
                newLocationEntity.WHAT = What.LocationCreated.ToString()
                ' Only a fresh create forces LOG_HS on; a copy keeps the value mapped from the
                ' DTO.
                newLocationEntity.LOG_HS = NullableBool.True
            Else
                newLocationEntity.WHAT = What.LocationCopied.ToString()

                Call CustomMapper.Map(aOldLocation, oldLocationEntity)
                Call newLocationEntity.SetAuditWhatDescription(newLocationEntity.WHAT, Me.Session, oldLocationEntity)
            End If

            ' LC_VERSION comes from the active version of the entity's lifecycle, not from the
            ' DTO.
            Dim lcversion = VersionValidator.GetActiveVersion(Of RndvLc)(newLocationEntity.LC, -1D)

            newLocationEntity.LC_VERSION = lcversion
            newLocationEntity.LAST_MODIFIED = System.DateTime.UtcNow

            Me.Session.Context.RndvLo.AddFast(Me.Session.Context, newLocationEntity)
        End Sub

        ''' <summary>
        ''' Type and ACTIVE are filtered in the database. OrderBy takes a Func, so it binds to
        ''' Enumerable.OrderBy, and the sort plus anything chained after it runs in memory.
        ''' </summary>
        Private Function GetLocationOfType(aLocationType As Decimal, orderByFunction As Func(Of LocationHeaderDTO, String)) As IEnumerable(Of LocationHeaderDTO)
            Return (From x In Me.Session.Context.RndvLo
                    Where x.LO_TYPE.Equals(aLocationType) AndAlso
                        x.ACTIVE = NullableBool.True).Select(CustomMapper.RndvLoBase_Dto).OrderBy(orderByFunction)
        End Function

        ''' <summary>
        ''' Syncs the RndvLoAl links of aParentId from the old set to the new set, matched by
        ''' allergen ID. aOldAllergens is consumed: matched items are removed from it, and whatever
        ''' remains is deleted. For example, with old {A, B} and new {B, C}, B is taken out of the
        ''' old list and skipped because it is already linked, C gets a new link, and A is left over
        ''' so its link is removed.
        ''' </summary>
        Private Sub UpdateAllergens(aNewAllergens As List(Of AllergenDTO), aOldAllergens As List(Of AllergenDTO),
                                    aParentId As Decimal?)

            ' Uses a comparer built without a type argument, unlike UpdateLocation. Identical
            ' lists end the method here with no writes.
            Dim listsAreSame As Boolean = Not (CompareObjectsUtils.GetObjectComparer().Compare(aNewAllergens, aOldAllergens).Differences.Any)

            If listsAreSame Then 'No changes happened from the client
                Return
            End If

            For Each selectedAllergen In aNewAllergens
                Dim addedRecord = aOldAllergens.FirstOrDefault(Function(aX) aX.ID.Value = selectedAllergen.ID.Value)

                Dim entityRecord = Me.Session.Context.RndvLoAl.FindFast(Me.Session.Context, aParentId, selectedAllergen.ID)

                If addedRecord IsNot Nothing Then
                    aOldAllergens.Remove(addedRecord)
                End If

                ' Existing links are kept as they are, so an allergen already stored is not added
                ' twice.
                If entityRecord IsNot Nothing Then
                    Continue For
                End If

                Dim newAllergen = New RndvLoAl With
                        {
                            .AL = selectedAllergen.ID,
                            .LO = aParentId,
                            .WHAT = What.AllergenAdded.GetDescription
                        }

                ' The audit description records the allergen's short description under
                ' AL_SHORT_DESC.
                Call newAllergen.SetAuditWhatDescription(
                    newAllergen.WHAT, Me.Session, Nothing,
                    New Dictionary(Of String, Object) From {
                                    {"AL_SHORT_DESC", selectedAllergen.ShortDescription}
                                })

                Me.Session.Context.RndvLoAl.Add(newAllergen)
            Next

            For Each dto In aOldAllergens
                'Update the description to say that it was removed
                Dim entityRecord = Me.Session.Context.RndvLoAl.FindFast(Me.Session.Context, aParentId, dto.ID)

                ' WHAT and the audit description are set on the link before Remove, so the
                ' deletion carries the AllergenRemoved text. The link must exist, because the
                ' lookup result is used without a check.
                entityRecord.WHAT = What.AllergenRemoved.GetDescription()

                Call entityRecord.SetAuditWhatDescription(
                    entityRecord.WHAT, Me.Session, Nothing,
                    New Dictionary(Of String, Object) From {
                                    {"AL_SHORT_DESC", dto.ShortDescription}
                                })

                Me.Session.Context.RndvLoAl.Remove(entityRecord)
            Next
        End Sub
    End Class
End Namespace
