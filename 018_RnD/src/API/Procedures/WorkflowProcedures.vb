' Looks up, creates and updates workflows and returns them as Model.Workflow wrappers around
' WorkflowFullDTO objects. Lookups by id and by short description both end in GetWorkflowInternal,
' which resolves the DTO through the session cache's GetOrAddWorkflowFullDTO. Template lookups
' query RndvWfTp on the session's EF context directly. CreateWorkflow passes the new DTO to that
' same cache call under its id. Status changes and mandatory info field queries unwrap the
' wrapper's internal DTO for the StatusModifier or Workflow services.
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.ExtensionMethods
Imports RnD.Model

Namespace API.Procedures
    Friend Class WorkflowProcedures
        Inherits Procedure
        Implements IWorkflowProcedures

        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Function GetWorkflow(aWorkflowId As Decimal?) As IWorkflow Implements IWorkflowProcedures.GetWorkflow
            ' Reading .Value on a Nothing id throws InvalidOperationException before the cache is
            ' reached.
            Dim lDto As WorkflowFullDTO = GetWorkflowInternal(aWorkflowId.Value)
            Return New Model.Workflow(lDto, API)
        End Function

        ''' <summary>
        ''' The current DTO and the initial DTO the wrapper started from both go to
        ''' UpdateStandardProperties. This method is not part of IWorkflowProcedures.
        ''' </summary>
        Public Sub SaveWorkflowStandardProperties(aWorkflow As IWorkflow)
            Dim lWorkflow = CType(aWorkflow, Model.Workflow)
            Dim lWorkflowLast = aWorkflow.GetInitialInternalDTO(Of WorkflowFullDTO)()
            Dim lWorkflowCurrent = aWorkflow.GetInternalDTO(Of WorkflowFullDTO)()

            BusinessObjectFactory.Workflow.UpdateStandardProperties(lWorkflowCurrent, lWorkflowLast)
            ' This runs only if the update did not throw, so the wrapper is refreshed with the
            ' current DTO only after a successful update.
            lWorkflow.UpdateCopy(lWorkflowCurrent)
        End Sub

        Public Function GetWorkflow(aWorkflowShortDescription As String) As IWorkflow Implements IWorkflowProcedures.GetWorkflow
            Return New Model.Workflow(GetWorkflowInternal(aWorkflowShortDescription), API)
        End Function

        Public Function GetWorkflowMandatoryInfoFields(aWorkflowShortDescription As String) As List(Of IInfoField) Implements IWorkflowProcedures.GetWorkflowMandatoryInfoFields
            Dim lWorkflow = GetWorkflow(aWorkflowShortDescription)
            Return GetWorkflowMandatoryInfoFields(lWorkflow)
        End Function

        Public Function GetWorkflowMandatoryInfoFields(aWorkflowId As Decimal?) As List(Of IInfoField) Implements IWorkflowProcedures.GetWorkflowMandatoryInfoFields
            Dim lWorkflow = GetWorkflow(aWorkflowId)
            Return GetWorkflowMandatoryInfoFields(lWorkflow)
        End Function

        ''' <summary>
        ''' Uses FirstOrDefault and does not filter on ACTIVE, so if several templates share a short
        ''' description, the first one returned wins. No match throws BusinessException.
        ''' </summary>
        Public Function GetWorkflowTemplateId(aShortDescription As String) As Decimal? Implements IWorkflowProcedures.GetWorkflowTemplateId
            Dim lResult As Decimal? = Nothing

            Dim lRndvWfTp = (From ix As Model.EF.RndvWfTp In BusinessObjectFactory.GenericFactorySession.Context.RndvWfTp
                             Where ix.SHORT_DESC.Equals(aShortDescription)).FirstOrDefault()

            If lRndvWfTp Is Nothing Then
                Throw New BusinessException($"Workflow Template with ShortDescription: '{aShortDescription}' was not found!")
            End If

            lResult = lRndvWfTp.WF_TP

            Return lResult
        End Function

        ''' <summary>
        ''' Only active templates count here. SingleOrDefault throws InvalidOperationException when
        ''' two active templates share the short description, and finding none throws
        ''' BusinessException.
        ''' </summary>
        Public Function CreateWorkflow(aShortDescription As String) As IWorkflow Implements IWorkflowProcedures.CreateWorkflow
            Dim lRndvWfTp = (From ix As Model.EF.RndvWfTp In BusinessObjectFactory.GenericFactorySession.Context.RndvWfTp
                             Where ix.SHORT_DESC = aShortDescription AndAlso
                                   ix.ACTIVE = NullableBool.True).SingleOrDefault()

            If lRndvWfTp Is Nothing Then
                Throw New BusinessException($"Workflow Template with ShortDescription: '{aShortDescription}' was not found!")
            End If

            Return CreateWorkflow(lRndvWfTp.WF_TP, lRndvWfTp.WF_TP_VERSION)
        End Function

        Public Function CreateWorkflow(aWorkflowTemplateId As Decimal?, aWorkflowTemplateVersion As Decimal?) As IWorkflow Implements IWorkflowProcedures.CreateWorkflow
            Dim lCreateWorkflowDto As New CreateWorkflowDTO() With {
                .WorkflowTemplate = aWorkflowTemplateId
            }

            Dim lNewWorkflowDto As WorkflowFullDTO = BusinessObjectFactory.Workflow.Create(lCreateWorkflowDto)
            ' The created DTO goes to the cache under its new ID, and the same DTO object is then
            ' wrapped and returned.
            BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddWorkflowFullDTO(lNewWorkflowDto.ID, BusinessObjectFactory, lNewWorkflowDto)

            Return New Model.Workflow(lNewWorkflowDto, API)
        End Function

        ''' <summary>
        ''' CType throws InvalidCastException for any IWorkflow that is not a Model.Workflow.
        ''' </summary>
        Public Sub ChangeStatus(aWorkflow As IWorkflow, aStatusId As Decimal) Implements IWorkflowProcedures.ChangeStatus
            Dim lWorkflow = CType(aWorkflow, Model.Workflow)
            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lWorkflow.InternalDTO)
        End Sub

        Private Function GetWorkflowInternal(aWorkflowId As Decimal) As WorkflowFullDTO
            Return BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddWorkflowFullDTO(aWorkflowId, BusinessObjectFactory, Nothing)
        End Function

        ''' <summary>
        ''' WF_VALUE is matched with SingleOrDefault. No row throws BusinessException, several rows
        ''' throw InvalidOperationException, and a single row's WF id is then resolved through the
        ''' cache.
        ''' </summary>
        Private Function GetWorkflowInternal(aWorkflowShortDescription As String) As WorkflowFullDTO
            Dim lWorkflow As Model.EF.RndvWf = (From ix As Model.EF.RndvWf In BusinessObjectFactory.GenericFactorySession.Context.RndvWf
                                                      Where ix.WF_VALUE = aWorkflowShortDescription).SingleOrDefault

            If lWorkflow Is Nothing Then
                Throw New BusinessException($"Workflow with ShortDescription: '{aWorkflowShortDescription}' was not found!")
            End If

            Return BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddWorkflowFullDTO(lWorkflow.WF, BusinessObjectFactory, Nothing)
        End Function

        Private Function GetWorkflowMandatoryInfoFields(aWorkflow As IWorkflow) As List(Of IInfoField)
            Dim lWorkflowDTO As WorkflowFullDTO
            Dim lInfoFieldDTOs As IEnumerable(Of InfoFieldFullDTO)

            For Each lInfoCard As IInfoCard In aWorkflow.InfoCards
                Dim lCardInfoFields = lInfoCard.InfoFields
            Next

            Dim lInfoFields As New List(Of IInfoField)
            lWorkflowDTO = aWorkflow.GetInternalDTO(Of WorkflowFullDTO)()

            ' Each mandatory field DTO is wrapped as an InfoField typed on RndvWfIi and tied to
            ' API and the given workflow. A new list is built on every call.
            lInfoFieldDTOs = BusinessObjectFactory.Workflow.GetMandatoryInfoFields(lWorkflowDTO)
            lInfoFields.AddRange(From lInfoFieldDTO In lInfoFieldDTOs Select New Model.InfoField(Of Model.EF.RndvWfIi)(lInfoFieldDTO, API, aWorkflow))

            Return lInfoFields
        End Function
    End Class
End Namespace
