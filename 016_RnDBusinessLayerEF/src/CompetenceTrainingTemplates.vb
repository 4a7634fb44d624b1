' Links a competence to its training templates. It reads those links as sorted headers and as
' per-link details, and it writes edited lists back. Update compares the new header and detail
' lists with the old ones. Only when either comparison shows a difference does it call Save and
' then record a CompetenceTrainingDifferences event for the competence. Save pairs each new header
' with an old one by ID. It adds or updates the link row stored with version -1, then deletes
' links whose old headers were left unpaired. Every add, update and remove sets a WHAT code and an
' audit description built by GetDescription.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.CompetenceManagement
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace CompetenceManagement
Public Class CompetenceTrainingTemplates
    Inherits BusinessObject
    Implements ICompetenceTrainingTemplates

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Returns an empty sequence when the competence is not found. Otherwise each link's template
    ''' is resolved through NavigableRndvCmRt and mapped into a header DTO. The result is a
    ''' materialised list wrapped with AsQueryable, so later query operators run in memory rather
    ''' than against the database.
    ''' </summary>
    Public Function GetHeaders(aCompetenceId As Decimal) As IQueryable(Of RequestTemplateHeaderDTO) Implements ICompetenceTrainingTemplates.GetHeaders
        Dim lResult As List(Of RequestTemplateHeaderDTO)

        Dim lRndvCm As RndvCm = Session.Context.RndvCm.FindFast(Session.Context, aCompetenceId)
        lResult = New List(Of RequestTemplateHeaderDTO)
        If lRndvCm IsNot Nothing Then
            For Each lRndvCmRt As RndvCmRt In lRndvCm.RndvCmRt
                Dim lRequestTemplate As RndvRt = New NavigableRndvCmRt(Session, lRndvCmRt, True).RndvRt
                Dim lDTO As RequestTemplateHeaderDTO = New RequestTemplateHeaderDTO()
                Map(lRequestTemplate, lDTO)
                lResult.Add(lDTO)
            Next
        End If

        ' Headers come back sorted by Description, while GetAllTrainingsDetails keeps the order of
        ' the link collection.
        lResult = lResult.OrderBy(Function(x) x.Description).ToList()

        Return lResult.AsQueryable()
    End Function

    ''' <summary>
    ''' Builds one details DTO per link, holding the validity and replan settings stored on the link
    ''' row. An unknown competence yields an empty sequence.
    ''' </summary>
    Public Function GetAllTrainingsDetails(aCompetenceId As Decimal) As IQueryable(Of TrainingTemplateDetailsDTO) Implements ICompetenceTrainingTemplates.GetAllTrainingsDetails
        Dim lResult As List(Of TrainingTemplateDetailsDTO)

        Dim lRndvCm As RndvCm = Session.Context.RndvCm.FindFast(Session.Context, aCompetenceId)
        lResult = New List(Of TrainingTemplateDetailsDTO)
        If lRndvCm IsNot Nothing Then
            For Each lRndvCmRt As RndvCmRt In lRndvCm.RndvCmRt
                Dim lDTO As TrainingTemplateDetailsDTO = New TrainingTemplateDetailsDTO With
                    {
                        .ID = lRndvCmRt.RT,
                        .TrainingVersion = VersionValidator.GetActiveVersion(Of RndvRt)(lRndvCmRt.RT, lRndvCmRt.RT_VERSION),
                        .ValidityInDays = lRndvCmRt.VALID_IN_DAYS,
                        .ReplanBeforeExpiration = lRndvCmRt.REPLAN
                    }
                lResult.Add(lDTO)
            Next
        End If
        Return lResult.AsQueryable()
    End Function

    ''' <summary>
    ''' Touches no data. It wraps the given training ID and version in a single-element sequence,
    ''' leaving ValidityInDays and ReplanBeforeExpiration unset; AddTrainingTemplate later stores 0
    ''' for unset values.
    ''' </summary>
    Public Function GetNewTrainingDetails(aCompetenceId As Decimal, aTrainingId As Decimal, aTrainingVersion As Decimal) As IQueryable(Of TrainingTemplateDetailsDTO) Implements ICompetenceTrainingTemplates.GetNewTrainingDetails
        Dim lResult As List(Of TrainingTemplateDetailsDTO)

        lResult = New List(Of TrainingTemplateDetailsDTO)
        Dim lDTO As TrainingTemplateDetailsDTO = New TrainingTemplateDetailsDTO With
            {
                .ID = aTrainingId,
                .TrainingVersion = aTrainingVersion
            }
        lResult.Add(lDTO)
        Return lResult.AsQueryable()
    End Function

    ''' <summary>
    ''' Persists nothing when both comparisons are empty. Both comparisons are computed before the
    ''' check, so the non-short-circuit Or changes nothing. The event is queued in the same session
    ''' context as the changes made by Save.
    ''' </summary>
    Friend Sub Update(aNewTrainingTemplates As List(Of RequestTemplateHeaderDTO), aOldTrainingTemplates As List(Of RequestTemplateHeaderDTO), aNewTrainingTemplatesDetails As List(Of TrainingTemplateDetailsDTO),
                      aOldTrainingTemplatesDetails As List(Of TrainingTemplateDetailsDTO), aParentId As Decimal?)
        Dim lTemplHeaderChanges As KellermanSoftware.CompareNetObjects.ComparisonResult
        Dim lTemplDeatailChanges As KellermanSoftware.CompareNetObjects.ComparisonResult

        With CompareObjectsUtils.GetObjectComparer()
            lTemplHeaderChanges = .Compare(aNewTrainingTemplates, aOldTrainingTemplates)
            lTemplDeatailChanges = .Compare(aNewTrainingTemplatesDetails, aOldTrainingTemplatesDetails)
        End With
        If lTemplHeaderChanges.Differences.Any() Or lTemplDeatailChanges.Differences.Any() Then
            Save(aNewTrainingTemplates, aOldTrainingTemplates, aNewTrainingTemplatesDetails, aOldTrainingTemplatesDetails, aParentId)
            Dim cm As RndvCm = Session.Context.RndvCm.FindFast(Session.Context, aParentId)
            Dim lParams() As CustomKeyValuePair(Of String, Object) = New CustomKeyValuePair(Of String, Object)() _
                    {
                    New CustomKeyValuePair(Of String, Object)("CompetenceId", aParentId)
                    }

            ' The event carries the competence ID under the key CompetenceId.
            InsertEvent(cm, EventType.CompetenceTrainingDifferences, lParams)
        End If

    End Sub

    ''' <summary>
    ''' Every header must have an ID value, because ID.Value is read directly. Save changes
    ''' aOldTrainingTemplates in place by removing each paired entry, and whatever remains is
    ''' deleted. Example: old {A, B} and new {B, C}. B is paired and removed from the old list, C is
    ''' processed as new, and the leftover {A} is passed to Remove.
    ''' </summary>
    Private Sub Save(aNewTrainingTemplates As List(Of RequestTemplateHeaderDTO), aOldTrainingTemplates As List(Of RequestTemplateHeaderDTO), aNewTrainingTemplatesDetails As List(Of TrainingTemplateDetailsDTO),
                     aOldTrainingTemplatesDetails As List(Of TrainingTemplateDetailsDTO), aParentId As Decimal?)
        Dim lRndvCmRt As RndvCmRt
        Dim lOldTrainingTemplateDetailsDTO As TrainingTemplateDetailsDTO
        Dim lNewTrainingTemplateDetailsDTO As TrainingTemplateDetailsDTO

        For Each lNewTrainingTemplateDTO As RequestTemplateHeaderDTO In aNewTrainingTemplates
            Dim lOldTrainingTemplateDTO As RequestTemplateHeaderDTO = aOldTrainingTemplates.FirstOrDefault(Function(x) x.ID.Value = lNewTrainingTemplateDTO.ID.Value)

            ' Looks up the link with version -1, the only version AddTrainingTemplate writes. The
            ' result, not the old list, decides between adding and updating.
            lRndvCmRt = Session.Context.RndvCmRt.FindFast(Session.Context, aParentId, lNewTrainingTemplateDTO.ID, -1)

            ' An empty DTO stands in as the old details when the header is new. If an old header
            ' exists but no detail matches its ID and version, FirstOrDefault yields Nothing
            ' instead.
            lOldTrainingTemplateDetailsDTO = New TrainingTemplateDetailsDTO
            If lOldTrainingTemplateDTO IsNot Nothing Then
                aOldTrainingTemplates.Remove(lOldTrainingTemplateDTO)
                ' Details are paired with a header only when both ID and TrainingVersion equal the
                ' header's ID and ObjectVersion.
                lOldTrainingTemplateDetailsDTO = aOldTrainingTemplatesDetails.Where(Function(lTrDetails) lTrDetails.ID = lOldTrainingTemplateDTO.ID AndAlso lTrDetails.TrainingVersion = lOldTrainingTemplateDTO.ObjectVersion).FirstOrDefault()
            End If

            lNewTrainingTemplateDetailsDTO = aNewTrainingTemplatesDetails.Where(Function(lTrDetails) lTrDetails.ID = lNewTrainingTemplateDTO.ID AndAlso lTrDetails.TrainingVersion = lNewTrainingTemplateDTO.ObjectVersion).FirstOrDefault()
            AddOrUpdate(lNewTrainingTemplateDTO, lNewTrainingTemplateDetailsDTO, lOldTrainingTemplateDetailsDTO, lRndvCmRt, aParentId)
        Next

        If aOldTrainingTemplates.Any() Then
            Remove(aOldTrainingTemplates, aParentId)
        End If

    End Sub

    ''' <summary>
    ''' A header missing from the old list but already linked in the database is treated as an
    ''' update, not as a second insert.
    ''' </summary>
    Private Sub AddOrUpdate(aNewTrainingTemplateDTO As RequestTemplateHeaderDTO, aNewTrainingTemplateDetailsDTO As TrainingTemplateDetailsDTO, aOldTrainingTemplateDetailsDTO As TrainingTemplateDetailsDTO, aItemFromDb As RndvCmRt, aParentId As Decimal?)
        If aItemFromDb Is Nothing Then
            AddTrainingTemplate(aNewTrainingTemplateDTO, aNewTrainingTemplateDetailsDTO, aParentId)
        Else
            UpdateTrainingTemplate(aNewTrainingTemplateDetailsDTO, aOldTrainingTemplateDetailsDTO, aItemFromDb)
        End If

    End Sub

    ''' <summary>
    ''' Compares only as TrainingTemplateDetailsDTO. When they differ, the database row is copied
    ''' into a fresh DTO, only the changed properties are applied to it, and it is mapped back.
    ''' Fields that did not change keep their stored values.
    ''' </summary>
    Private Sub UpdateTrainingTemplate(aNewTrainingTemplateDetailsDTO As TrainingTemplateDetailsDTO, aOldTrainingTemplateDetailsDTO As TrainingTemplateDetailsDTO, aItemFromDb As RndvCmRt)
        Dim lResult As KellermanSoftware.CompareNetObjects.ComparisonResult
        lResult = CompareObjectsUtils.GetObjectComparer(GetType(TrainingTemplateDetailsDTO)).Compare(aNewTrainingTemplateDetailsDTO, aOldTrainingTemplateDetailsDTO)
        If lResult.Differences.Any Then
            Dim lDTO As New TrainingTemplateDetailsDTO
            Map(aItemFromDb, lDTO)
            lResult.SetObjectDifferenceOnly(lDTO)
            Map(lDTO, aItemFromDb)
            ' Marks the row as updated and builds its audit text from the stored RT, RT_VERSION
            ' and CM.
            aItemFromDb.WHAT = What.TrainingUpdated.GetDescription()
            aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, Session, Nothing, GetDescription(aItemFromDb.RT, aItemFromDb.RT_VERSION, aItemFromDb.CM))
        End If
    End Sub

    ''' <summary>
    ''' Always stores RT_VERSION -1, whatever ObjectVersion the header has. That version is used
    ''' only for the audit description. The competence ID and the header ID must both have values.
    ''' </summary>
    Private Sub AddTrainingTemplate(aNewTrainingTemplateDTO As RequestTemplateHeaderDTO, aNewTrainingTemplateDetailsDTO As TrainingTemplateDetailsDTO, aParentId As Decimal?)
        Dim lNewRndvCmRt As RndvCmRt
        lNewRndvCmRt = New RndvCmRt With
            {
                .CM = aParentId.Value,
                .RT = aNewTrainingTemplateDTO.ID.Value,
                .RT_VERSION = -1
            }
        ' A missing validity or replan value is stored as 0.
        lNewRndvCmRt.VALID_IN_DAYS = If(aNewTrainingTemplateDetailsDTO.ValidityInDays, 0)
        lNewRndvCmRt.REPLAN = If(aNewTrainingTemplateDetailsDTO.ReplanBeforeExpiration, 0)
        lNewRndvCmRt.WHAT = What.TrainingAdded.GetDescription()
        lNewRndvCmRt.SetAuditWhatDescription(lNewRndvCmRt.WHAT, Session, Nothing, GetDescription(aNewTrainingTemplateDTO.ID.Value, aNewTrainingTemplateDTO.ObjectVersion.Value, aParentId.Value))
        ' Only adds the row to the context; nothing here saves to the database.
        Session.Context.RndvCmRt.AddFast(Session.Context, lNewRndvCmRt)
    End Sub

    ''' <summary>
    ''' Deletes only rows with version -1 that match the competence and template ID. An old header
    ''' with no such row is skipped.
    ''' </summary>
    Private Sub Remove(aOldTrainingTemplates As List(Of RequestTemplateHeaderDTO), aParentId As Decimal?)
        For Each lOldTrainingTemplateDTO As RequestTemplateHeaderDTO In aOldTrainingTemplates
            Dim lRndvCmRt As RndvCmRt = Session.Context.RndvCmRt.Where(Function(lCmRt) lCmRt.CM = aParentId AndAlso
                                                                     lCmRt.RT = lOldTrainingTemplateDTO.ID AndAlso
                                                                     lCmRt.RT_VERSION = -1).FirstOrDefault()

            If lRndvCmRt IsNot Nothing Then
                ' Assigns the parent competence to the row before it is audited and removed.
                lRndvCmRt.RndvCm = Session.Context.RndvCm.FindFast(Session.Context, aParentId)
                lRndvCmRt.WHAT = What.TrainingRemoved.GetDescription()
                lRndvCmRt.SetAuditWhatDescription(lRndvCmRt.WHAT, Session, Nothing, GetDescription(lRndvCmRt.RT, lRndvCmRt.RT_VERSION, lRndvCmRt.CM))
                Session.Context.RndvCmRt.RemoveFast(Session.Context, lRndvCmRt)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the key/value set used for audit text. A version of -1 is first resolved through
    ''' GetActiveVersion; for example, RT 5 with version -1 looks up the template at the version
    ''' GetActiveVersion returns for (5, -1), while any other version is used as given.
    ''' </summary>
    Private Function GetDescription(aRt As Decimal, aRtVersion As Decimal, aCm As Decimal) As Dictionary(Of String, Object)
        Dim lResult As Dictionary(Of String, Object)
        lResult = New Dictionary(Of String, Object)
        Dim lRtVersion As Decimal = If(aRtVersion = -1, VersionValidator.GetActiveVersion(Of RndvRt)(aRt, aRtVersion), aRtVersion)
        ' The lookup result is dereferenced directly, so a missing template or competence fails
        ' with an exception rather than an empty description.
        lResult.Add("SHORT_DESC", Session.Context.RndvRt.FindFast(Session.Context, aRt, lRtVersion).SHORT_DESC)
        lResult.Add("CM_SHORT_DESC", Session.Context.RndvCm.FindFast(Session.Context, aCm).SHORT_DESC)

        Return lResult
    End Function

End Class
End Namespace
