' Reads and writes the child links between request templates: a parent template at a given version
' lists child templates, each with sequence, position, frequency, delay and attribute settings.
' GetFullRelations builds sorted DTOs for reading. Update fills in sequence and position on an
' edited list and calls Save only when that list differs from the old one. Save sends each new
' item through AddOrUpdate to insert or update its row, then deletes rows for old items left
' unmatched. Link rows are keyed by parent id, parent version, child id and sequence, and each
' write sets the WHAT audit marker plus a description holding the child's short description.
Imports AutoMapper
Imports Ninject.Infrastructure.Language
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace RequestTemplate
    Partial Public Class RequestTemplateRequestTemplates
        Inherits SessionObject
        Implements IRequestTemplateRequestTemplates

        ''' <summary>
        ''' Friend, so instances are created inside this assembly; the session handed to
        ''' SessionObject supplies the Session.Context used by every query and write below.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Produces one DTO per child link of the parent template at the given version, ordered by
        ''' Position; links whose child template cannot be found at all are left out.
        ''' </summary>
        <Log>
        Friend Function GetFullRelations(
            aRequestTemplateId As Decimal?,
            aRequestTemplateVersion As Decimal?
        ) As IQueryable(Of RequestTemplateRequestTemplateFullDTO) _
            Implements IRequestTemplateRequestTemplates.GetFullRelations

            Dim lRndvRt As RequestTemplateRecord =
                    Session.Context.RndvRt.FindFast(Session.Context,
                                                    New Object() {aRequestTemplateId, aRequestTemplateVersion})

            Dim lResult As New List(Of RequestTemplateRequestTemplateFullDTO)

            For Each lRequestTemplateRequestTemplate In lRndvRt.ChildRequestTemplates
                Dim lFullDTO = New RequestTemplateRequestTemplateFullDTO()
                CustomMapper.Map(lRequestTemplateRequestTemplate, lFullDTO)

                ' NavigableRndvRtRt resolves the child template the link points at; it can return
                ' Nothing, and then the fallback below is used.
                Dim lchildRndvRt =
                        New NavigableRndvRtRt(Session, lRequestTemplateRequestTemplate, True).RndvRtChild

                If lchildRndvRt Is Nothing Then
                    ' The fallback matches on RT alone, so it takes the first child record of any
                    ' version, and it fills only ShortDescription; Description and Attributes stay
                    ' unset for such links.
                    Dim lchildRndvRtOutOfFilter =
                            Session.Context.RndvRt.FirstOrDefault(
                                Function(x) x.RT = lRequestTemplateRequestTemplate.RT_CHILD)

                    ' No child record with that id exists, so the link is dropped from the result.
                    If lchildRndvRtOutOfFilter Is Nothing Then Continue For

                    lFullDTO.ShortDescription = lchildRndvRtOutOfFilter.SHORT_DESC
                Else
                    lFullDTO.Description = lchildRndvRt.DESCRIPTION
                    lFullDTO.ShortDescription = lchildRndvRt.SHORT_DESC

                    ' Attributes are read with the link's full identity: parent, parent version,
                    ' child, child version and sequence.
                    lFullDTO.Attributes = New RequestTemplateRequestTemplateAttributes(Session) _
                        .GetHeaders(lFullDTO.RT, lFullDTO.Version, lFullDTO.RT_Child, lFullDTO.RT_Child_Version,
                                    lFullDTO.Sequence)
                End If

                ' A stored child version of -1 marks a link that follows the child's current
                ' version, and Save turns the flag back into -1. For example, RT_Child_Version =
                ' -1 gives UseCurrentVersion = True, and 3 gives False.
                lFullDTO.UseCurrentVersion = (lFullDTO.RT_Child_Version = -1)

                lResult.Add(lFullDTO)
            Next

            ' Sorting happens in memory on the built list, and AsQueryable only wraps that list,
            ' so further query operators run over objects rather than against the database.
            Dim lResultIQueryable = (From x In lResult Order By x.Position).AsQueryable

            Return lResultIQueryable
        End Function

        ''' <summary>
        ''' Saves an edited list of child links for one parent. aOldRequestTemplates should hold the
        ''' list as it was loaded, because Save matches against it and deletes whatever it does not
        ''' match.
        ''' </summary>
        <Log>
        Friend Sub Update(aNewRequestTemplates As List(Of RequestTemplateRequestTemplateFullDTO),
                          aOldRequestTemplates As List(Of RequestTemplateRequestTemplateFullDTO),
                          aParentId As Decimal?,
                          aParentVersion As Decimal?)

            ' Sequence and position are filled in on the incoming items before comparing, so the
            ' comparison and the key lookups in Save see the values that will be stored.
            SequenceCalculator.AssignSequenceToNewItems(aNewRequestTemplates.ToEnumerable)

            SequenceCalculator.AssignPositionToNewItems(aNewRequestTemplates.ToEnumerable)

            SequenceCalculator.VerifyAndUpdatePositions(aNewRequestTemplates.ToEnumerable, True)

            ' Nothing is written when the new and old lists compare equal.
            If CompareObjectsUtils _
                .GetObjectComparer.Compare(aNewRequestTemplates, aOldRequestTemplates).Differences.Any Then
                Save(aNewRequestTemplates, aOldRequestTemplates, aParentId, aParentVersion)
            End If
        End Sub

        ''' <summary>
        ''' Adds one link row per DTO under the given parent version, with no comparison, audit text
        ''' or attributes. Only VERSION comes from the parameter; the parent id and all other
        ''' columns come from the DTO through CustomMapper.
        ''' </summary>
        Friend Sub InsertRequestTemplates(aRequestTemplates As List(Of RequestTemplateRequestTemplateFullDTO),
                                          aParentVersion As Decimal?)

            For Each lRequestTemplate As RequestTemplateRequestTemplateFullDTO In aRequestTemplates
                Dim lRequestTemplateRequestTemplate = New RequestTemplateRelation()

                CustomMapper.Map(lRequestTemplate, lRequestTemplateRequestTemplate)
                lRequestTemplateRequestTemplate.VERSION = aParentVersion
                Session.Context.RndvRtRt.AddFast(Session.Context, lRequestTemplateRequestTemplate)
            Next
        End Sub

        ''' <summary>
        ''' Runs in two passes. First, each new item is inserted or updated and its match is removed
        ''' from aOldRequestTemplates. Second, whatever remains in aOldRequestTemplates is deleted,
        ''' so the caller's old collection is changed.
        ''' </summary>
        <Log>
        Private Sub Save(aNewRequestTemplates As IEnumerable(Of RequestTemplateRequestTemplateFullDTO),
                         aOldRequestTemplates As ICollection(Of RequestTemplateRequestTemplateFullDTO),
                         aParentId As Decimal?,
                         aParentVersion As Decimal?
            )

            'Iterate through incoming arguments. If the new item is present in the database, update it, otherwise add it
            For Each lNewRequestTemplate As RequestTemplateRequestTemplateFullDTO In aNewRequestTemplates
                ' A ticked UseCurrentVersion overrides an explicit child version, and the link is
                ' stored with the -1 marker.
                If lNewRequestTemplate.UseCurrentVersion AndAlso lNewRequestTemplate.RT_Child_Version <> -1 Then
                    lNewRequestTemplate.RT_Child_Version = -1
                End If

                ' Old and new items match on RT, Version, RT_Child and Sequence. Each of these
                ' must have a value, because .Value on an empty Decimal? throws.
                Dim lOldRequestTemplate As RequestTemplateRequestTemplateFullDTO =
                        aOldRequestTemplates.FirstOrDefault(
                            Function(aX) aX.RT.Value = lNewRequestTemplate.RT.Value AndAlso
                                         aX.Version.Value = lNewRequestTemplate.Version.Value AndAlso
                                         aX.RT_Child.Value = lNewRequestTemplate.RT_Child.Value AndAlso
                                         aX.Sequence.Value = lNewRequestTemplate.Sequence.Value)

                'Find in database request_template_request_template to be updated
                Dim lItemFromDb = Session.Context.RndvRtRt _
                    .FindFast(Session.Context,
                              New Object() {aParentId, aParentVersion, lNewRequestTemplate.RT_Child, lNewRequestTemplate.Sequence})

                ' Removing the match here keeps it out of the delete pass below.
                If lOldRequestTemplate IsNot Nothing Then 'An old and a new item with the same signature are present
                    'Update Old Collection so to remove all Old Requests not more present
                    aOldRequestTemplates.Remove(lOldRequestTemplate)
                End If

                ' Insert or update is decided by the database row, not by the old list. A new item
                ' with no old match but an existing row at that key is updated against the row's
                ' stored values.
                AddOrUpdate(lNewRequestTemplate, lOldRequestTemplate, lItemFromDb, aParentId, aParentVersion)
            Next

            'Iterate through OLD items not present in NEW items and delete them
            Dim lOldItems = From lOldRequestTemplate In aOldRequestTemplates
                            Select lItemFromDatabase = Session.Context.RndvRtRt.FindFast(Session.Context, New Object() {aParentId, aParentVersion, lOldRequestTemplate.RT_Child, lOldRequestTemplate.Sequence}),
                                   lAttributes = lOldRequestTemplate.Attributes

            ' The query is deferred and runs here, after the first loop has removed matched items,
            ' so only unmatched old items are looked up; items with no database row are skipped.
            For Each lOldItem In lOldItems
                If lOldItem.lItemFromDatabase IsNot Nothing Then
                    lOldItem.lItemFromDatabase.WHAT = What.Delete_RequestTemplateRequestTemplate.ToString

                    lOldItem.lItemFromDatabase.SetAuditWhatDescription(What.Delete_RequestTemplateRequestTemplate.ToString,
                                                                       Session)

                    ' The child's short description goes into the delete audit info, using the
                    ' same fallback to any record with the child id as GetFullRelations.
                    Dim lchildRndvRt =
                            New NavigableRndvRtRt(Session, lOldItem.lItemFromDatabase, True).RndvRtChild

                    Dim lChildShortDescription As String

                    If lchildRndvRt Is Nothing Then
                        Dim lchildRndvRtOutOfFilter =
                                Session.Context.RndvRt.FirstOrDefault(
                                    Function(x) x.RT = lOldItem.lItemFromDatabase.RT_CHILD)

                        If lchildRndvRtOutOfFilter IsNot Nothing Then _
                            lChildShortDescription = lchildRndvRtOutOfFilter.SHORT_DESC
                    Else
                        lChildShortDescription = lchildRndvRt.SHORT_DESC
                    End If

                    Dim lAdditionalInfo As New Dictionary(Of String, Object)

                    lAdditionalInfo.Add("RT_CHILD_SHORT_DESC", lChildShortDescription)

                    lOldItem.lItemFromDatabase.SetAuditWhatDescription(
                        lOldItem.lItemFromDatabase.WHAT,
                        Session,
                        Nothing,
                        lAdditionalInfo)

                    Session.Context.RndvRtRt.Remove(lOldItem.lItemFromDatabase)

                    ' Attributes are deleted by passing an empty new list against the old
                    ' attributes, with the removed row as their owner.
                    If lOldItem.lAttributes Is Nothing OrElse
                       Not lOldItem.lAttributes.Any Then Continue For

                    Attributes.Update(New List(Of AttributeDTO),
                                      lOldItem.lAttributes.ToList,
                                      lOldItem.lItemFromDatabase)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Inserts when no row exists at the key parent id, parent version, child id and sequence;
        ''' otherwise it updates that row.
        ''' </summary>
        <Log>
        Private Sub AddOrUpdate(aNewRequestTemplate As RequestTemplateRequestTemplateFullDTO,
                                aOldRequestTemplate As RequestTemplateRequestTemplateFullDTO,
                                aItemFromDb As RequestTemplateRelation,
                                aParentId As Decimal?,
                                aParentVersion As Decimal?)
            If aItemFromDb Is Nothing Then
                AddRequestTemplate(aNewRequestTemplate, aParentId, aParentVersion)
            Else
                UpdateRequestTemplate(aNewRequestTemplate, aOldRequestTemplate, aItemFromDb)
            End If
        End Sub

        <Log>
        Private Sub AddRequestTemplate(aNewRequestTemplate As RequestTemplateRequestTemplateFullDTO,
                                       aParentId As Decimal?,
                                       aParentVersion As Decimal?)
            ' Builds a new link row with defaults for unset values, audits it as an insert, adds
            ' it, then inserts its attributes; a Nothing item is ignored.
            If aNewRequestTemplate Is Nothing Then Exit Sub

            ' Unset values get defaults. FrequencyType.Undefined becomes Always, CountBased forces
            ' FREQ_UNIT to "rq", InheritAttributes NotSet becomes NotSpecified, InvertFrequency
            ' Undefined becomes False, and a missing NrPlannedRq becomes 1. RT_Child_Version must
            ' have a value because .Value is read.
            Dim lRndvRtRt As New RequestTemplateRelation With _
                    {
                        .DELAY = aNewRequestTemplate.Delay,
                        .DELAY_UNIT = aNewRequestTemplate.DelayUnit,
                        .FREQ_TP = If(aNewRequestTemplate.FrequencyType = FrequencyType.Undefined, FrequencyType.Always, aNewRequestTemplate.FrequencyType),
                        .FREQ_UNIT = If(aNewRequestTemplate.FrequencyType = FrequencyType.CountBased, "rq", aNewRequestTemplate.FrequencyUnit),
                        .FREQ_VAL = aNewRequestTemplate.FrequencyValue,
                        .INHERIT_AU =
                            If(aNewRequestTemplate.InheritAttributes = ThreeState.NotSet, ThreeState.NotSpecified, aNewRequestTemplate.InheritAttributes),
                        .INVERT_FREQ =
                            If(aNewRequestTemplate.InvertFrequency = NullableBool.Undefined, NullableBool.False, aNewRequestTemplate.InvertFrequency),
                        .LAST_CNT = aNewRequestTemplate.LastCount,
                        .LAST_SCHED = aNewRequestTemplate.LastScheduled,
                        .LAST_VAL = aNewRequestTemplate.LastValue,
                        .NR_PLANNED_RQ =
                            If(aNewRequestTemplate.NrPlannedRq.HasValue, aNewRequestTemplate.NrPlannedRq, 1),
                        .RT = aParentId,
                        .RT_CHILD = aNewRequestTemplate.RT_Child,
                        .RT_CHILD_VERSION = aNewRequestTemplate.RT_Child_Version.Value,
                        .SEQ = aNewRequestTemplate.Sequence,
                        .VERSION = aParentVersion,
                        .POSITION = aNewRequestTemplate.Position
                    }

            lRndvRtRt.WHAT = What.Insert_RequestTemplateRequestTemplate.ToString

            Dim lAdditionalInfo As New Dictionary(Of String, Object)

            ' The audit text takes the child's short description from the DTO, not from the
            ' database.
            lAdditionalInfo.Add("RT_CHILD_SHORT_DESC", aNewRequestTemplate.ShortDescription)

            lRndvRtRt _
                .SetAuditWhatDescription(lRndvRtRt.WHAT, Session, Nothing, lAdditionalInfo)

            Session.Context.RndvRtRt.AddFast(Session.Context, lRndvRtRt)

            If aNewRequestTemplate.Attributes Is Nothing OrElse
               Not aNewRequestTemplate.Attributes.Any Then Exit Sub

            ' ToList copies only the references, so stamping the parent id and version below also
            ' changes the caller's attribute objects.
            Dim lAttributes As List(Of AttributeDTO) = aNewRequestTemplate.Attributes.ToList

            For Each attribute As AttributeDTO In lAttributes
                attribute.ParentId = aParentId
                attribute.ParentVersion = aParentVersion
            Next

            ' The row just added is looked up by the same key so it can be passed to the
            ' attributes as their owner; the empty old list makes every attribute an insert.
            Dim lItemFromDatabase =
                    Session.Context.RndvRtRt _
                        .FindFast(Session.Context,
                                  New Object() {aParentId, aParentVersion, aNewRequestTemplate.RT_Child, aNewRequestTemplate.Sequence})

            Attributes.Update(lAttributes,
                              New List(Of AttributeDTO),
                              lItemFromDatabase)
        End Sub

        ''' <summary>
        ''' Compares the new item with its previous state, writes only the changed properties onto
        ''' the database row, then updates attributes and records an update audit entry.
        ''' </summary>
        <Log>
        Private Sub UpdateRequestTemplate(aNewRequestTemplate As RequestTemplateRequestTemplateFullDTO,
                                          aOldRequestTemplate As RequestTemplateRequestTemplateFullDTO,
                                          aItemFromDb As RequestTemplateRelation
            )
            Dim lItemFromDatabase = aItemFromDb
            Dim lComparer = CompareObjectsUtils.GetObjectComparer(GetType(RequestTemplateRequestTemplateFullDTO))

            'If there is no old object, compare with the object from database
            Dim lOldRequestTemplateToCompare = New RequestTemplateRequestTemplateFullDTO

            ' Without an old item, the comparison base is the stored row mapped to a DTO, so an
            ' item missing from the old list but already in the database is compared against the
            ' database.
            If aOldRequestTemplate IsNot Nothing Then
                lOldRequestTemplateToCompare = aOldRequestTemplate
            Else
                CustomMapper.Map(lItemFromDatabase, lOldRequestTemplateToCompare)
            End If

            Dim lResult = lComparer.Compare(aNewRequestTemplate, lOldRequestTemplateToCompare)

            If lResult.Differences.Any Then
                ' The changes are applied to a DTO copy of the row rather than to the new item, so
                ' properties the comparison found equal keep their stored values.
                Dim lObjectToUpdate As New RequestTemplateRequestTemplateFullDTO

                CustomMapper.Map(lItemFromDatabase, lObjectToUpdate)

                lResult.SetObjectDifferenceOnly(lObjectToUpdate)

                ' An unset InheritAttributes becomes Yes on update, unlike the NotSpecified used
                ' on insert.
                lObjectToUpdate.InheritAttributes = If(aNewRequestTemplate.InheritAttributes = ThreeState.NotSet,
                                                       ThreeState.Yes,
                                                       aNewRequestTemplate.InheritAttributes)

                ' SEQ is part of the row's key, and Entity Framework does not allow changing the
                ' key of a tracked entity, so a new sequence is applied by copy, remove and add.
                ' For example, a row edited from sequence 2 to 5 is cloned with AutoMapper, the
                ' row at 2 is removed, and a new row at 5 is added.
                If lObjectToUpdate.Sequence.Value <> lItemFromDatabase.SEQ Then
                    Dim lNewItem As New RequestTemplateRelation

                    Mapper.Map(Of RequestTemplateRelation, RequestTemplateRelation)(lItemFromDatabase, lNewItem)
                    Session.Context.RndvRtRt.RemoveFast(Session.Context, lItemFromDatabase)
                    CustomMapper.Map(lObjectToUpdate, lNewItem)

                    ' CountBased frequency stores "rq" as its unit in both branches, as on insert.
                    lNewItem.FREQ_UNIT = If(lNewItem.FREQ_TP = FrequencyType.CountBased, "rq", lNewItem.FREQ_UNIT)
                    Session.Context.RndvRtRt.AddFast(Session.Context, lNewItem)
                Else
                    CustomMapper.Map(lObjectToUpdate, lItemFromDatabase)

                    lItemFromDatabase.FREQ_UNIT = If(lItemFromDatabase.FREQ_TP = FrequencyType.CountBased, "rq", lItemFromDatabase.FREQ_UNIT)
                End If
            End If

            ' The owner row for the attributes is looked up with the new item's RT, Version,
            ' RT_Child and Sequence, which means the row at the new sequence.
            Dim lParentItemFromDatabase =
                    Session.Context.RndvRtRt _
                        .FindFast(Session.Context,
                                  New Object() {aNewRequestTemplate.RT, aNewRequestTemplate.Version, aNewRequestTemplate.RT_Child,
                                                aNewRequestTemplate.Sequence})

            ' Missing attribute lists are passed as empty lists, so when there are no old
            ' attributes every new attribute counts as added.
            Attributes.Update _
                (
                    If(aNewRequestTemplate.Attributes IsNot Nothing,
                       aNewRequestTemplate.Attributes.ToList,
                       New List(Of AttributeDTO)),
                    If(aOldRequestTemplate IsNot Nothing AndAlso aOldRequestTemplate.Attributes IsNot Nothing,
                       aOldRequestTemplate.Attributes.ToList,
                       New List(Of AttributeDTO)),
                    lParentItemFromDatabase
                )

            lItemFromDatabase.WHAT = What.Update_RequestTemplateRequestTemplate.ToString

            ' Uses the same child short-description lookup and fallback as the delete path, here
            ' for the update audit text.
            Dim lChildRndvRt = New NavigableRndvRtRt(Session, lItemFromDatabase, True).RndvRtChild

            Dim lChildShortDescription As String

            If lChildRndvRt Is Nothing Then
                Dim lchildRndvRtOutOfFilter =
                        Session.Context.RndvRt.FirstOrDefault(
                            Function(x) x.RT = lItemFromDatabase.RT_CHILD)

                If lchildRndvRtOutOfFilter IsNot Nothing Then _
                    lChildShortDescription = lchildRndvRtOutOfFilter.SHORT_DESC
            Else
                lChildShortDescription = lChildRndvRt.SHORT_DESC
            End If

            Dim lAdditionalInfo As New Dictionary(Of String, Object)

            lAdditionalInfo.Add("RT_CHILD_SHORT_DESC", lChildShortDescription)
            lItemFromDatabase.SetAuditWhatDescription(lItemFromDatabase.WHAT, Session, Nothing, lAdditionalInfo)

            Session.Context.Entry(lItemFromDatabase).CurrentValues.SetValues(lItemFromDatabase)
        End Sub

        ''' <summary>
        ''' Backing field for Attributes; it stays Nothing until first use.
        ''' </summary>
        Private mRequestTemplateRequestTemplateAttributes As RequestTemplateRequestTemplateAttributes
        ''' <summary>
        ''' Created on first access and reused afterwards, so every attribute update from this
        ''' instance goes through one object sharing the same session.
        ''' </summary>
        Private ReadOnly Property Attributes As RequestTemplateRequestTemplateAttributes
            Get
                If mRequestTemplateRequestTemplateAttributes Is Nothing Then
                    mRequestTemplateRequestTemplateAttributes = New RequestTemplateRequestTemplateAttributes(Session)
                End If
                Return mRequestTemplateRequestTemplateAttributes
            End Get
        End Property

    End Class
End Namespace
