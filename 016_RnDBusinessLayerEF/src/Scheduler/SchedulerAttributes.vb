' Manages the attribute rows attached to scheduler records, building on a generic
' attribute-inheritance base class that does the adding, comparing and template population. The
' public methods look up the scheduler entity through the session context and pass it to base
' routines (Update, AddAttribute, PopulateAttributesFor). Those routines call back into the
' overrides here to read template attributes, insert and number rows, and label audit entries.
' GetHeaders combines saved rows with rows still waiting to be inserted in the change tracker, so
' attributes added earlier in the same session show up before saving.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Scheduler
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity

Namespace Scheduler

    Public Class SchedulerAttributes
        Inherits AttributeInheriter(Of RndvSchAu, RndvSch, RndvScht, RndvScht)
        Implements ISchedulerAttributes

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Sub UpdateAttributes(aNewScheduler As SchedulerFullDTO, aOldScheduler As SchedulerFullDTO) Implements ISchedulerAttributes.UpdateAttributes
            If CheckAndSetNestedProperty(aNewScheduler.Attributes, aOldScheduler.Attributes) Then
                ' When both lists are missing there is nothing to compare. A missing old list is
                ' replaced by an empty one below, so every entry in the new list is compared
                ' against nothing.
                If aNewScheduler.Attributes Is Nothing AndAlso aOldScheduler.Attributes Is Nothing Then Return
                Dim lDB_Scheduler As RndvSch = Session.Context.RndvSch.FindFast(Session.Context, aNewScheduler.ID)
                Dim lNewAttributes As List(Of AttributeDTO) = aNewScheduler.Attributes.ToList()
                Dim lOldAttributes As List(Of AttributeDTO) = If(aOldScheduler.Attributes IsNot Nothing, aOldScheduler.Attributes.ToList(), New List(Of AttributeDTO))
                Update(lNewAttributes, lOldAttributes, lDB_Scheduler)
            End If
        End Sub

        Public Sub AssignAttribute(aAttributeDTO As AttributeDTO) Implements ISchedulerAttributes.AssignAttribute
            ' The attribute's ParentId names the scheduler. If no scheduler is found, a translated
            ' business exception is raised that includes the attribute's short description.
            Dim lScheduler As RndvSch = Session.Context.RndvSch.FindFast(Session.Context, aAttributeDTO.ParentId)
            If lScheduler Is Nothing Then
                Throw New BusinessException(
                    String.Format(GetTranslatedException("NoSchedulerAPIFailed"), aAttributeDTO.ShortDescription))
            End If
            AddAttribute(aAttributeDTO, lScheduler)
        End Sub

        Public Function GetHeaders(aSchedulerId As Decimal?) As IQueryable(Of AttributeDTO) Implements ISchedulerAttributes.GetHeaders
            Dim lReturnValue As New List(Of AttributeDTO)
            ' Saved rows come back ordered by AUSEQ. Pending additions are appended after them in
            ' tracker order, whatever their sequence numbers.
            Dim lRndvSchAuList = Session.Context.RndvSchAu.Where(Function(schau) schau.SCH = aSchedulerId).OrderBy(Function(schau) schau.AUSEQ).ToList()
            lRndvSchAuList.AddRange(Session.Context.ChangeTracker.Entries(Of RndvSchAu).Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.SCH = aSchedulerId.Value).[Select](Function(x) x.Entity))
            For Each lRndvSchAu As RndvSchAu In lRndvSchAuList
                ' Rows whose attribute definition is not loaded are left out of the result.
                If lRndvSchAu.RndvAu IsNot Nothing Then
                    Dim lDTO As AttributeDTO = CustomMapper.RndvSchAu_DtoCompiled.Invoke(lRndvSchAu)
                    ' CommentRequired is kept only under the GMP licence. Without it the value
                    ' becomes Null.
                    lDTO.CommentRequired = If(Session.Licenses.RnDSuiteGMP, lDTO.CommentRequired, NullableBool.Null)
                    lDTO = FormatAttributeValueIfPossible(lDTO)
                    ' Each header gets an empty value list, so callers receive no list entries
                    ' from this method.
                    lDTO.ValueList = New ValueList(Of ValueListBaseDTO)()
                    lReturnValue.Add(lDTO)
                End If
            Next
            Return lReturnValue.AsQueryable()
        End Function

        ''' <summary>
        ''' Fills a scheduler with the attributes of its template through the base population
        ''' routine.
        ''' </summary>
        Friend Function AddAttributes(aScheduler As RndvSch, aSchedulerTemplate As RndvScht) As IEnumerable(Of AttributeDTO)
            Return PopulateAttributesFor(aScheduler, aSchedulerTemplate, Nothing, Nothing)
        End Function

        Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvScht) As List(Of AttributeToBeAssigned)
            Throw New NotImplementedException()
        End Function

        Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvScht) As List(Of AttributeToBeAssigned)
            Dim lReturnValue As List(Of AttributeToBeAssigned) = aConfigurationalObject.RndvSchtAu _
                .Select(Of AttributeToBeAssigned)(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)) _
                .ToList()
            NormalizeAttributeVersions(lReturnValue)
            Return lReturnValue
        End Function

        Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvScht) As List(Of AttributeToBeAssigned)
            Throw New NotImplementedException()
        End Function

        Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvScht) As List(Of AttributeToBeAssigned)
            ' Keeps only template rows whose attribute definition is marked as inherited; see
            ' IsMandatory.
            Dim lMandatorySchedulerAttributes As List(Of AttributeToBeAssigned) = aConfigurationalObject.RndvSchtAu _
                .Where(Function(x) IsMandatory(x)) _
                .[Select](Of AttributeToBeAssigned)(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)) _
                .ToList()
            NormalizeAttributeVersions(lMandatorySchedulerAttributes)
            Return lMandatorySchedulerAttributes
        End Function

        Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As RndvSch) As AttributeDTO
            ' The new row is tagged with the add audit code, and its language delegate is set so
            ' language instances can be created for it.
            Dim lDB_SchedulerAu As New RndvSchAu() With {.SCH = aOperationalObject.SCH, .WHAT = What.AAApi.GetDescription(), .AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance}
            ' The attribute definition is fetched by both id and version, and its VALUE_LIST_TP
            ' drives the value-list translation step below.
            Dim lDB_RndvAu As RndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
            lDB_SchedulerAu.RndvAu = lDB_RndvAu
            aAttributeToBeAssigned.MapTo(lDB_SchedulerAu)
            TrySetValueListTranslations(lDB_SchedulerAu.AU, lDB_SchedulerAu.AU_VERSION, lDB_SchedulerAu.VALUE, lDB_RndvAu.VALUE_LIST_TP, lDB_SchedulerAu)
            Session.Context.RndvSchAu.AddFast(Session.Context, lDB_SchedulerAu)

            lDB_SchedulerAu.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent

            Dim lReturnValue As New AttributeDTO()
            ' The DTO is mapped from the stored row, so it reflects the values after MapTo and the
            ' translation step.
            CustomMapper.Map(lDB_SchedulerAu, lReturnValue)
            Return lReturnValue
        End Function

        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvSch) As Decimal
            ' Tracked local rows, including unsaved ones, are combined with database rows. A row
            ' found in both places does no harm, because only the maximum is used. For example,
            ' saved sequences 1 and 2 plus an unsaved 3 give 4; with no rows the result is 1.
            Dim lAttributesInDb As List(Of RndvSchAu) = Session.Context.RndvSchAu.Local.Where(Function(x) x.SCH = aParentInstance.SCH).ToList()
            lAttributesInDb.AddRange(Session.Context.RndvSchAu.Where(Function(x) x.SCH = aParentInstance.SCH).ToList())
            If Not lAttributesInDb.Any() Then Return 1
            Return lAttributesInDb.Select(Function(aX) aX.AUSEQ).Max() + 1
        End Function

        ''' <summary>
        ''' The three audit hooks ignore the entity and return only the What code for an update, an
        ''' add or a removal.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntity As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.AAApiUpdate.GetDescription()}
        End Function

        Protected Friend Overrides Function GetAddedState(aEntity As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.AAApi.GetDescription()}
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntity As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.AAApiRemove.GetDescription()}
        End Function

        Private Function IsMandatory(x As RndvSchtAu) As Boolean
            ' The template row is wrapped in a navigable so its attribute definition can be
            ' reached. With no definition the attribute counts as not mandatory.
            Dim lAttribute = New Navigable.NavigableRndvSchtAu(Session, x, False).RndvAu
            Return If(lAttribute IsNot Nothing, lAttribute.INHERIT_AU = ThreeState.Yes, False)
        End Function

    End Class

End Namespace
