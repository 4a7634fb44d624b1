Imports System.Web.Http.OData.Query
Imports AutoMapper
Imports KellermanSoftware
Imports Ninject
Imports PostSharp.Extensibility
Imports RnD.AntlrFormulaParser.DIHelpers
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.CompetenceManagement
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.BusinessObjects
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace CompetenceManagement
Partial Public Class Competence
    Inherits BusinessLayer.EF.Base.BusinessObject
    Implements ICompetence

    Friend Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)

    End Sub

    ''' <summary>
    ''' Returns the Competence CM header records, with respect to the passed OData query object
    ''' </summary>
    ''' <param name="aOqo"></param>
    ''' <returns></returns>
    Public Function GetHeaders(aOqo As ODataQueryOptions(Of CompetenceFullDTO)) As IQueryable(Of CompetenceFullDTO) Implements ICompetence.GetHeaders
        Dim xResult As IQueryable(Of CompetenceFullDTO)
        Dim xCmList = Session.Context.RndvCm.Select(CustomMapper.RndvCm_Dto)

        ' Without query options, the full unfiltered query is returned.
        If aOqo Is Nothing Then
            xResult = xCmList
        Else
            ' The cast needs the query options to keep CompetenceFullDTO as the element type. A
            ' projecting $select would produce another type. Results are not tracked by the
            ' context.
            xResult = DirectCast(aOqo.ApplyTo(xCmList).AsNoTracking.AsQueryable, IQueryable(Of CompetenceFullDTO))
        End If

        Return xResult
    End Function

    ''' <summary>
    ''' Returns empty competence DTO, ready to be populated and stored
    ''' </summary>
    ''' <returns></returns>
    Public Function GetEmpty() As CompetenceFullDTO Implements ICompetence.GetEmpty
        Dim xResult As New CompetenceFullDTO
        Dim xCompRec As New RndvCm

        'Set the competence life-cycle description from the default life cycle
        Dim xDef = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = ObjectType.Competence).Select(Function(lDef) lDef).FirstOrDefault
        Dim xLifeCycle = Session.Context.RndvLc.Where(Function(lLifeCycle) lLifeCycle.LC = xDef.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True).Select(Function(lLifeCycle) lLifeCycle).FirstOrDefault

        ' A sequence value is taken when the empty DTO is built, even if it is never saved.
        xCompRec.CM = SequenceGenerator.GetSequence(Of RndvCm)()
        CustomMapper.Map(xCompRec, xResult)
        xResult.LifeCycleDescription = xLifeCycle.NAME

        Return xResult
    End Function

    ''' <summary>
    ''' Retrieves the competence header information for the specified CompetenceId
    ''' </summary>
    ''' <param name="aCompetenceId"></param>
    ''' <returns></returns>
    Public Function GetHeader(aCompetenceId As Decimal?) As CompetenceHeaderDTO

        ' Returns Nothing when no row matches. More than one match throws.
        Return Session.Context.RndvCm.Where(Function(lCm) lCm.CM = aCompetenceId).Select(CustomMapper.RndvCm_Dto).SingleOrDefault

    End Function

    ''' <summary>
    ''' Gets the full information about a specific competence
    ''' </summary>
    ''' <param name="aCompetenceId"></param>
    ''' <returns></returns>
    Public Function GetFull(aCompetenceId As Decimal) As CompetenceFullDTO Implements ICompetence.GetFull

        ' A missing competence gives no header, so the mapped result is Nothing and the lists
        ' below are not set.
        Dim xReturnDto = Mapper.Map(Of CompetenceHeaderDTO, CompetenceFullDTO)(GetHeader(aCompetenceId))

        If xReturnDto IsNot Nothing Then
            ' Buttons for document and replanning
            'Trainings
            xReturnDto.Trainings = New List(Of RequestTemplateHeaderDTO)

            'Documents
            xReturnDto.AssignedDocument = DocumentAssigner.GetCompetenceDocument(aCompetenceId)

            'Replanning
            xReturnDto.TrainingsDetails = New List(Of TrainingTemplateDetailsDTO)
        End If

        Return xReturnDto
    End Function

    ''' <summary>
    ''' Main method to detect what kind of action should be done - insert, update or no action at all, during the saving of the data
    ''' </summary>
    ''' <param name="aNewCompetence"></param>
    ''' <param name="aOldCompetence"></param>
    ''' <remarks></remarks>
    Public Sub UpdateCompetence(aNewCompetence As CompetenceFullDTO, aOldCompetence As CompetenceFullDTO) Implements ICompetence.UpdateCompetence

        Dim xIsInsert As Boolean = False
        Dim xCompResult As CompareNetObjects.ComparisonResult
        Dim xCompareObjects = BusinessLayer.EF.Utilities.CompareObjectsUtils.GetObjectComparer(GetType(CompetenceFullDTO))

        ' A missing or zero ID marks a new competence.
        If aNewCompetence.ID Is Nothing OrElse aNewCompetence.ID = 0 Then
            aNewCompetence.ID = SequenceGenerator.GetSequence(Of RndvCm)
            xIsInsert = True
        End If

        ' The ID is assigned before comparing, so on an insert the new ID is part of what the
        ' comparer sees.
        xCompResult = xCompareObjects.Compare(aNewCompetence, aOldCompetence)

        'Update the competence
        If xCompResult.Differences.Any Then UpdateCompetenceRecord(aNewCompetence, aOldCompetence, xCompResult)

        ' The trainings update below passes empty old lists on insert, so none of the old DTO's
        ' trainings reach it.
        If aNewCompetence.TrainingsDetails IsNot Nothing Then
            For Each xTrCRD As TrainingTemplateDetailsDTO In aNewCompetence.TrainingsDetails
                ' Replanning may start at most as many days before expiry as the validity lasts.
                ' With validity 365, a replan of 365 passes and 400 throws. This check runs after
                ' the header has already been changed in the context.
                If xTrCRD.ReplanBeforeExpiration > xTrCRD.ValidityInDays Then
                    Throw New BusinessException(GetTranslatedException("ReplanValueSmallerThanValidity"))
                End If
            Next
        End If

        'Update eventual changes in assigned trainings
        TrainingTemplates.Update(If(aNewCompetence.Trainings IsNot Nothing, aNewCompetence.Trainings.ToList, New List(Of RequestTemplateHeaderDTO)),
                                 If(aOldCompetence.Trainings IsNot Nothing AndAlso Not xIsInsert, aOldCompetence.Trainings.ToList, New List(Of RequestTemplateHeaderDTO)),
                                 If(aNewCompetence.TrainingsDetails IsNot Nothing, aNewCompetence.TrainingsDetails.ToList, New List(Of TrainingTemplateDetailsDTO)),
                                 If(aOldCompetence.TrainingsDetails IsNot Nothing AndAlso Not xIsInsert, aOldCompetence.TrainingsDetails.ToList, New List(Of TrainingTemplateDetailsDTO)),
                                 aNewCompetence.ID)

        'Update the document in case the document is assigned previously and we need to replace it (because we have assigned new one)
        Dim xCompetenceDocument = Session.Context.RndvCmDc.FirstOrDefault(Function(x) x.CM = aNewCompetence.ID.Value)

        ' The document is rewritten on insert, when the new one is cleared, when none is linked
        ' yet, or when a different one is chosen. An unchanged link is left alone.
        If xIsInsert OrElse aNewCompetence.AssignedDocument Is Nothing OrElse xCompetenceDocument Is Nothing OrElse xCompetenceDocument.DC <> aNewCompetence.AssignedDocument.ID Then
            DocumentAssigner.UpdateCompetenceDocument(aNewCompetence.ID.Value, aNewCompetence.AssignedDocument)
        End If

        'HEADER CHANGING (UPDATE OF THE COMPETENCE)
        Dim xChangedRecord As RndvCm = Session.Context.RndvCm.Local.Where(Function(lCm) lCm.CM = aNewCompetence.ID).SingleOrDefault

        ' Local only holds rows this context has loaded or added. If neither happened in this
        ' save, no timestamp or transfer flag is set.
        If xChangedRecord IsNot Nothing Then
            xChangedRecord.LAST_MODIFIED = DateTime.UtcNow
            xChangedRecord.TRANSFERRED = NullableBool.False
        End If
    End Sub

    ''' <summary>
    ''' Returns the active competence headers, ordered by short description
    ''' </summary>
    ''' <returns></returns>
    Public Function GetActiveCompetences() As IQueryable(Of CompetenceHeaderDTO) Implements ICompetence.GetActiveCompetences
        Return Session.Context.RndvCm.Select(CustomMapper.RndvCm_Dto).OrderBy(Function(i) i.ShortDescription).Where(Function(x) x.Active = NullableBool.True)
    End Function

    ''' <summary>
    ''' Finds all appropriate headers according to the provided paging parameters
    ''' </summary>
    ''' <param name="aFilter"></param>
    ''' <param name="aSkip"></param>
    ''' <param name="aTake"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFilteredHeaders(ByVal aFilter As String, ByVal aSkip As Integer, ByVal aTake As Integer) As IQueryable(Of CompetenceHeaderDTO) Implements ICompetence.GetFilteredHeaders

        ' A null or empty filter becomes "", which every Contains accepts, so all active rows
        ' match. Both sides are lowercased so matching ignores case.
        Dim xFilterText As String = If(String.IsNullOrEmpty(aFilter), "", aFilter).ToLower

        ' The ordering comes before Skip and Take so pages follow a fixed order. For example, skip
        ' 20, take 10 gives rows 21 to 30 by short name.
        Return Session.Context.RndvCm.Where(Function(x) x.ACTIVE = NullableBool.True).OrderBy(Function(i) i.SHORT_DESC).Select(Function(cm) cm).Select(CustomMapper.RndvCm_Dto).Where(Function(x) x.ShortDescription.ToLower.Contains(xFilterText) OrElse x.Description.ToLower.Contains(xFilterText)).Skip(aSkip).Take(aTake)
    End Function


#Region "Updates and inserts"

    ''' <summary>
    ''' Main method for updating the competence user-updatable data. If the competence is newly created, it will be inserted, otherwise the original record for the competence will be updated
    ''' </summary>
    ''' <param name="aNewCompetence"></param>
    ''' <param name="aOldCompetence"></param>
    ''' <param name="aComparisonResult"></param>
    ''' <remarks></remarks>
    Private Sub UpdateCompetenceRecord(aNewCompetence As CompetenceFullDTO, aOldCompetence As CompetenceFullDTO, aComparisonResult As CompareNetObjects.ComparisonResult)
        'take the original record from the database (original record, no changes)
        Dim xOldDbRecord = Session.Context.RndvCm.FindFast(Session.Context, aNewCompetence.ID)
        Dim xExistingCompetence As CompetenceFullDTO


        If xOldDbRecord Is Nothing Then
            ' No stored row means an insert. If the IDs match, it is a plain insert. If they
            ' differ, the old DTO is passed so the row is marked as an update and audited against
            ' it.
            If aNewCompetence.ID = aOldCompetence.ID Then
                InsertCompetence(aNewCompetence)
            Else
                InsertCompetence(aNewCompetence, aOldCompetence)
            End If
        Else
            'Copy the original database record to the competence object, but only differences in data will be mapped,
            'in order to keep the reference to the competence Dto (source)
            '---Do mapping here---
            xExistingCompetence = New CompetenceFullDTO
            CustomMapper.Map(xOldDbRecord, xExistingCompetence)
            ' Only the fields that differ between the new and old DTOs are copied onto the fresh
            ' copy of the stored row. Mapping it back then leaves every unchanged column at its
            ' database value.
            aComparisonResult.SetObjectDifferenceOnly(xExistingCompetence)
            CustomMapper.Map(xExistingCompetence, xOldDbRecord)

            'Add audit data for the competence
            xOldDbRecord.WHAT = What.ModifyRecord.ToString
            Session.Context.Entry(xOldDbRecord).CurrentValues.SetValues(xOldDbRecord)
        End If
    End Sub

    ''' <summary>
    ''' Inserts a new competence entity within the DB
    ''' </summary>
    ''' <param name="aNewCompetence"></param>
    ''' <param name="aOldCompetence"></param>
    ''' <remarks></remarks>
    Private Sub InsertCompetence(aNewCompetence As CompetenceFullDTO, Optional aOldCompetence As CompetenceFullDTO = Nothing)
        Dim xCompRec As New RndvCm

        'get the current versions of the competence life cycle and competence flag SS (used to keep history track)
        Dim xDef = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = ObjectType.Competence).First
        Dim xLifecycle = Session.Context.RndvLc.Where(Function(lLifeCycle) lLifeCycle.LC = xDef.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True).FirstOrDefault
        ' First throws if this flags row is absent, which stops the insert.
        Dim xCompFlags = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = RnD.Common.Constant.DBConstants.INITIAL_USER_MANAGEMENT_STATUS).First

        xCompRec.ACTIVE = xCompFlags.ACTIVE
        xCompRec.ALLOW_MODIFY = xCompFlags.ALLOW_MODIFY
        xCompRec.SS = xCompFlags.SS
        xCompRec.LOG_HS = xDef.LOG_HS
        xCompRec.LC = xDef.DEF_LC
        xCompRec.LC_VERSION = xLifecycle.VERSION

        ' The defaults above are set first, so any of those fields the DTO mapping also covers
        ' take the DTO's value.
        CustomMapper.Map(aNewCompetence, xCompRec)      'map the data onto the new entity

        'mark the record as insert or update record
        If aOldCompetence Is Nothing Then
            xCompRec.WHAT = What.InsertRecord.GetDescription
        Else
            xCompRec.WHAT = What.UpdateRecord.GetDescription

            'write the audit data in the dynamic tables
            Dim xPrevComp As New RndvCm
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(aOldCompetence, xPrevComp)
            xCompRec.SetAuditWhatDescription(xCompRec.WHAT, Session, xPrevComp, Nothing)
        End If

        ' Short names must be unique regardless of case, ignoring the row itself. The check comes
        ' before AddFast, so a duplicate is never added.
        If Session.Context.RndvCm.Where(Function(lCm) lCm.SHORT_DESC.ToLower = xCompRec.SHORT_DESC.ToLower AndAlso lCm.CM <> xCompRec.CM).Select(Function(lCm) lCm).ToList.Any Then
            Throw New BusinessException(String.Format(GetTranslatedException("SameObjectShortDesc")))
        End If

        Session.Context.RndvCm.AddFast(Session.Context, xCompRec)

    End Sub

#End Region

    ''' <summary>
    ''' Created on first use and reused for this instance, sharing the same session.
    ''' </summary>
    Private mCompetenceTrainingTemplates As CompetenceTrainingTemplates
    Private ReadOnly Property TrainingTemplates As CompetenceTrainingTemplates
        Get
            If mCompetenceTrainingTemplates Is Nothing Then
                mCompetenceTrainingTemplates = New CompetenceTrainingTemplates(Session)
            End If

            Return mCompetenceTrainingTemplates
        End Get
    End Property

    Private mDocumentAssigner As CompetenceDocument
    Private ReadOnly Property DocumentAssigner As CompetenceDocument
        Get
            If mDocumentAssigner Is Nothing Then
                mDocumentAssigner = New CompetenceDocument(Session)
            End If

            Return mDocumentAssigner
        End Get
    End Property

End Class
End Namespace
