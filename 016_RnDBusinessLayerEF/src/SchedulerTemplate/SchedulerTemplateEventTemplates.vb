' Reads and writes the links between one scheduler template version and its event templates.
' GetFullRelations and GetHeaders load the template through GetSchedulerTemplate and resolve each
' link's event template through NavigableRndvSchtEt. Update compares the edited list with the
' earlier one, and only when they differ does Save walk the new list, sending each item to
' AddEventTemplate or UpdateEventTemplate and then deleting rows for old items left unmatched.
' Every add, update and delete sets WHAT and an audit description carrying the event template
' short description. Changes are staged on Session.Context, and no SaveChanges call is made here.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace SchedulerTemplate

''' <summary>
''' BusinessLayer Object of SchedulerTemplateEventTemplates
''' </summary>
Public Class SchedulerTemplateEventTemplates
    Inherits RnD.BusinessLayer.EF.Base.BusinessObject
    Implements ISchedulerTemplateEventTemplate

#Region "Declarations"

#End Region

#Region "Constructors"

    Friend Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)

    End Sub

#End Region

#Region "Overrides"

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Builds one DTO per link of the template version, filling version and descriptions from the
    ''' linked event template.
    ''' </summary>
    Friend Function GetFullRelations(ByVal aSchedulerTemplateId As Decimal?, ByVal aSchedulerTemplateVersion As Decimal?) As IQueryable(Of RnD.BusinessLayer.Interfaces.SchedulerTemplateEventTemplateFullDTO) Implements ISchedulerTemplateEventTemplate.GetFullRelations
        Dim lSchedulerTemplate As RnD.Model.EF.RndvScht = GetSchedulerTemplate(aSchedulerTemplateId, aSchedulerTemplateVersion)

        Dim lSchedulerTemplateEventTemplates As New List(Of SchedulerTemplateEventTemplateFullDTO)
        For Each lSchedulerTemplateEventTemplate In lSchedulerTemplate.RndvSchtEt
            Dim lDevice As New RnD.BusinessLayer.Interfaces.SchedulerTemplateEventTemplateFullDTO()
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(lSchedulerTemplateEventTemplate, lDevice)
            Dim lNavigableRndvSchtEt As New RnD.BusinessLayer.EF.Navigable.NavigableRndvSchtEt(Session, lSchedulerTemplateEventTemplate, True)
            Dim lRndvET = lNavigableRndvSchtEt.RndvET
            '- it is possible to create event template only connection, it means that event template may not exists in Database.
            '- So it is not an error
            If lRndvET Is Nothing Then
                ' If the link's own event template is not found, any event template with the same
                ' ET number is used, whatever its version.
                Dim lEventET = Session.Context.RndvET.FirstOrDefault(Function(x) x.ET = lSchedulerTemplateEventTemplate.ET)
                If lEventET Is Nothing Then
                    ' A link with no event template of that ET at all is left out of the result.
                    Continue For
                End If
                lDevice.ShortDescription = lEventET.SHORT_DESC
                lDevice.ET_Version = lEventET.VERSION
                lDevice.Description = lEventET.DESCRIPTION
            Else
                lDevice.ET_Version = lRndvET.VERSION
                lDevice.Description = lRndvET.DESCRIPTION
                lDevice.ShortDescription = lRndvET.SHORT_DESC
            End If

            lSchedulerTemplateEventTemplates.Add(lDevice)
        Next
        ' The sort runs in memory, and AsQueryable wraps the list, so later query operators also
        ' run in memory, not against the database.
        Return lSchedulerTemplateEventTemplates.OrderBy(Function(aX) aX.ShortDescription).AsQueryable
    End Function

    ''' <summary>
    ''' The event templates the scheduler template version links, each at the version its link
    ''' leads to; links whose event template cannot be found are left out.
    ''' </summary>
    Friend Function GetHeaders(ByVal aId As Decimal?, ByVal aVersion As Decimal?) As List(Of RnD.BusinessLayer.Interfaces.Model.EventTemplateFullDTO) Implements ISchedulerTemplateEventTemplate.GetHeaders
        ' Compiled once so the same delegate maps every row in the Select below.
        Dim lMap = RnD.BusinessLayer.EF.Common.CustomMapper.RndvEt_FullDto.Compile()
        ' Unlike GetFullRelations, no lookup by ET number alone is tried, so a link whose
        ' navigable RndvET is Nothing is dropped even if another version of that ET exists.
        Return GetSchedulerTemplate(aId, aVersion).RndvSchtEt.
            Select(Function(x) New RnD.BusinessLayer.EF.Navigable.NavigableRndvSchtEt(Session, x, True).RndvET).
            Where(Function(x) x IsNot Nothing).
            Select(lMap).ToList()
    End Function

    Friend Sub Update(ByVal aNewEventTemplates As List(Of SchedulerTemplateEventTemplateFullDTO), ByVal aOldEventTemplates As List(Of SchedulerTemplateEventTemplateFullDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
        ' When the comparer finds no differences between the two lists, nothing is staged.
        If Utilities.CompareObjectsUtils.GetObjectComparer.Compare(aNewEventTemplates, aOldEventTemplates).Differences.Any Then
            Save(aNewEventTemplates, aOldEventTemplates, aParentId, aParentVersion)
        End If
    End Sub

    Private Sub Save(ByVal aNewEventTemplates As IEnumerable(Of SchedulerTemplateEventTemplateFullDTO), ByVal aOldEventTemplates As ICollection(Of SchedulerTemplateEventTemplateFullDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
        For Each lNewEventTemplate In aNewEventTemplates


            ' This changes the caller's DTO objects, and they are compared later in
            ' UpdateEventTemplate with this value.
            If lNewEventTemplate.ET_Version <> -1 Then
                lNewEventTemplate.ET_Version = -1
            End If

            ' Old and new items are paired by SCHT, Version and ET together.
            Dim lOldEventTemplate = aOldEventTemplates.FirstOrDefault(Function(aX) aX.SCHT.Equals(lNewEventTemplate.SCHT) AndAlso aX.Version.Equals(lNewEventTemplate.Version) AndAlso aX.ET.Equals(lNewEventTemplate.ET))
            ' The row is looked up under aParentId and aParentVersion, not under the DTO's own
            ' SCHT and Version.
            Dim lItemFromDb As RndvSchtEt = Session.Context.RndvSchtEt.FindFast(Session.Context, aParentId, aParentVersion, lNewEventTemplate.ET)
            If lOldEventTemplate IsNot Nothing Then
                ' Removing each matched item leaves in the caller's aOldEventTemplates only links
                ' absent from the new list. Example: old holds ET 5 and ET 7, new holds ET 5 and
                ' ET 9, all with equal SCHT and Version. ET 5 is removed and updated, ET 9 with no
                ' row is added, and ET 7 remains and is deleted by the loop below.
                aOldEventTemplates.Remove(lOldEventTemplate)
            End If

            AddOrUpdate(lNewEventTemplate, lOldEventTemplate, lItemFromDb, aParentId, aParentVersion)
        Next

        ' Each leftover old DTO is looked up by ET under the parent. Leftovers with no row are
        ' skipped by the check below.
        For Each lItemFromDatabase In aOldEventTemplates.Select(Function(lOldEventTemplate) New With {.lItemFromDatabase = Session.Context.RndvSchtEt.FindFast(Session.Context, aParentId, aParentVersion, CType(lOldEventTemplate.ET, Decimal?))})
            If lItemFromDatabase.lItemFromDatabase IsNot Nothing Then
                ' WHAT is set first because SetAuditWhatDescription receives it as the action.
                lItemFromDatabase.lItemFromDatabase.WHAT = What.DeleteRelation.ToString

                Dim lNavigableRndvSchtEt As New RnD.BusinessLayer.EF.Navigable.NavigableRndvSchtEt(Session, lItemFromDatabase.lItemFromDatabase, True)
                Dim lRndvET = lNavigableRndvSchtEt.RndvET
                Dim lET_SHORT_DESC As String
                '- it is possible to create event template only connection, it means that event template may not exists in Database.
                '- So it is not an error
                If lRndvET Is Nothing Then
                    ' This is the same fallback by ET number used in GetFullRelations.
                    Dim lEventET = Session.Context.RndvET.FirstOrDefault(Function(x) x.ET = lItemFromDatabase.lItemFromDatabase.ET)
                    If lEventET Is Nothing Then
                        ' When no event template with this ET exists at all, this link is audited
                        ' without a short description and still removed.
                        lET_SHORT_DESC = Nothing
                    Else
                        lET_SHORT_DESC = lEventET.SHORT_DESC
                    End If
                Else
                    lET_SHORT_DESC = lRndvET.SHORT_DESC
                End If

                Dim lAuditRiskyMeasures = New Dictionary(Of String, Object) From {
                    {"ET_SHORT_DESC", lET_SHORT_DESC}
                }
                lItemFromDatabase.lItemFromDatabase.SetAuditWhatDescription(lItemFromDatabase.lItemFromDatabase.WHAT, Me.Session, Nothing, lAuditRiskyMeasures)

                ' The removal is only staged on the context.
                Session.Context.RndvSchtEt.Remove(lItemFromDatabase.lItemFromDatabase)
            End If
        Next
    End Sub

    Private Sub AddOrUpdate(ByVal aNewEventTemplate As SchedulerTemplateEventTemplateFullDTO, ByVal aOldEventTemplate As SchedulerTemplateEventTemplateFullDTO, ByVal aItemFromDb As RndvSchtEt, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
        ' Whether a row exists decides between add and update, not whether an old DTO was matched.
        If aItemFromDb Is Nothing Then
            AddEventTemplate(aNewEventTemplate, aParentId, aParentVersion)
        Else
            UpdateEventTemplate(aNewEventTemplate, aOldEventTemplate, aItemFromDb)
        End If
    End Sub

    Private Sub AddEventTemplate(ByVal aNewEventTemplate As SchedulerTemplateEventTemplateFullDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
        Dim hRndvSchtEt As RndvScht = Session.Context.RndvScht.FindFast(Session.Context, aParentId, aParentVersion)
        ' Each .Value throws InvalidOperationException when aParentId, aParentVersion or the DTO's
        ' ET is Nothing.
        Dim lItemFromDb = New RndvSchtEt With {
             .SCHT = aParentId.Value, .VERSION = aParentVersion.Value,
             .ET = aNewEventTemplate.ET.Value,
             .WHAT = What.CreateRelation.ToString
        }
        Dim lAuditRiskyMeasures = New Dictionary(Of String, Object) From {
        {"ET_SHORT_DESC", aNewEventTemplate.ShortDescription}
         }

        ' The audit takes the short description from the DTO, not from the database.
        lItemFromDb.SetAuditWhatDescription(lItemFromDb.WHAT, Me.Session, Nothing, lAuditRiskyMeasures)
        Session.Context.RndvSchtEt.AddFast(Session.Context, lItemFromDb)

    End Sub

    Private Sub UpdateEventTemplate(ByVal aNewEventTemplate As SchedulerTemplateEventTemplateFullDTO, ByVal aOldEventTemplate As SchedulerTemplateEventTemplateFullDTO, ByVal aItemFromDb As RndvSchtEt)
        Dim lCompareLogic = Utilities.CompareObjectsUtils.GetObjectComparer(GetType(SchedulerTemplateEventTemplateFullDTO))
        Dim lOldValues As New SchedulerTemplateEventTemplateFullDTO

        ' The baseline is the matched old DTO, or else the current row mapped into a fresh DTO.
        If aOldEventTemplate IsNot Nothing Then
            lOldValues = aOldEventTemplate
        Else
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(aItemFromDb, lOldValues)
        End If

        Dim lResults = lCompareLogic.Compare(aNewEventTemplate, lOldValues)
        If lResults.Differences.Any Then
            Dim lNewValues As New SchedulerTemplateEventTemplateFullDTO
            ' The row is mapped to a fresh DTO, SetObjectDifferenceOnly is applied to it with the
            ' comparison result, and the DTO is mapped back onto the row.
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(aItemFromDb, lNewValues)
            lResults.SetObjectDifferenceOnly(lNewValues)

            RnD.BusinessLayer.EF.Common.CustomMapper.Map(lNewValues, aItemFromDb)

        End If
        ' WHAT and the audit description are set even when the comparison found no differences.
        aItemFromDb.WHAT = What.UpdateRelation.ToString
        Dim lAuditRiskyMeasures = New Dictionary(Of String, Object) From {
        {"ET_SHORT_DESC", aNewEventTemplate.ShortDescription}
         }

        aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, Me.Session, Nothing, lAuditRiskyMeasures)
        ' Copies the row's own property values into its context entry.
        Session.Context.Entry(aItemFromDb).CurrentValues.SetValues(aItemFromDb)

    End Sub

    Private Function GetSchedulerTemplate(ByVal aSchedulerTemplateId As Decimal?, ByVal aSchedulerTypeVersion As Decimal?) As RnD.Model.EF.RndvScht
        Dim lSchedulerTemplate As RndvScht = Session.Context.RndvScht.FindFast(Session.Context, aSchedulerTemplateId, aSchedulerTypeVersion)
        If lSchedulerTemplate Is Nothing Then
            ' The message comes from GetTranslatedException for this key. Both read methods let
            ' the exception propagate to their callers.
            Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("SchedulerTemplateNotFound"))
        Else
            Return lSchedulerTemplate
        End If
    End Function


#End Region

End Class

End Namespace
