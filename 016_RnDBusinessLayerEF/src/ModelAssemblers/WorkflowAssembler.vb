Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Maps workflow records (RndvWf) to and from the workflow DTOs. The projections are
    ''' expression trees so Entity Framework can run them inside queries; keep them to plain
    ''' column assignments.
    ''' </summary>
    Public Class WorkflowAssembler

#Region " Explicit projections "

        ''' <summary>
        ''' Each DTO property is a plain column copy. Header properties such as CreatedByUsername,
        ''' StatusStyle1, LifeCycleDescription and StatusDescription have no column here, so they
        ''' keep their defaults unless a caller sets them after the query runs. A new assignment
        ''' must translate to SQL, or Entity Framework rejects the whole query.
        ''' </summary>
        Friend Shared ReadOnly RndvWf_HeaderDto As Expression(Of Func(Of RndvWf, WorkflowHeaderDTO)) =
            Function(aSource As RndvWf) New WorkflowHeaderDTO With {
                .ID = aSource.WF,
                .ShortDescription = aSource.SHORT_DESC,
                .Description = aSource.DESCRIPTION,
                .CreatedOn = aSource.CREATION_DATE,
                .CreatedBy = aSource.CREATED_BY,
                .ExecutionStartDate = aSource.EXEC_START_DATE,
                .ExecutionEndDate = aSource.EXEC_END_DATE,
                .LogHistory = aSource.LOG_HS,
                .WorkflowTemplate = aSource.WF_TP,
                .WorkflowTemplateVersion = aSource.WF_TP_VERSION,
                .WorkflowTemplateShortDescription = aSource.WF_TP_SHORT_DESC,
                .ModifyReason = aSource.LAST_COMMENT,
                .LifeCycle = aSource.LC,
                .LifecycleVersion = aSource.LC_VERSION,
                .Status = aSource.SS,
                .AllowModify = aSource.ALLOW_MODIFY,
                .Active = aSource.ACTIVE,
                .AccessRight = aSource.AR
            }

        ''' <summary>
        ''' The same columns as RndvWf_HeaderDto, into a full DTO whose collections the caller
        ''' fills afterwards.
        ''' </summary>
        Friend Shared ReadOnly RndvWf_FullDto As Expression(Of Func(Of RndvWf, WorkflowFullDTO)) =
            Function(aSource As RndvWf) New WorkflowFullDTO With {
                .ID = aSource.WF,
                .ShortDescription = aSource.SHORT_DESC,
                .Description = aSource.DESCRIPTION,
                .CreatedOn = aSource.CREATION_DATE,
                .CreatedBy = aSource.CREATED_BY,
                .ExecutionStartDate = aSource.EXEC_START_DATE,
                .ExecutionEndDate = aSource.EXEC_END_DATE,
                .LogHistory = aSource.LOG_HS,
                .WorkflowTemplate = aSource.WF_TP,
                .WorkflowTemplateVersion = aSource.WF_TP_VERSION,
                .WorkflowTemplateShortDescription = aSource.WF_TP_SHORT_DESC,
                .ModifyReason = aSource.LAST_COMMENT,
                .LifeCycle = aSource.LC,
                .LifecycleVersion = aSource.LC_VERSION,
                .Status = aSource.SS,
                .AllowModify = aSource.ALLOW_MODIFY,
                .Active = aSource.ACTIVE,
                .AccessRight = aSource.AR
            }

        ''' <summary>
        ''' Stays Nothing until the RndvWf_HeaderDtoCompiled getter first runs. After that it holds
        ''' the delegate for the rest of the process, so the compile cost is paid once.
        ''' </summary>
        Private Shared _RndvWf_HeaderDtoCompiled As Func(Of RndvWf, WorkflowHeaderDTO)
        ''' <summary>
        ''' Compiled on first use and cached, so in-memory mapping reuses the query projection.
        ''' </summary>
        Private Shared ReadOnly Property RndvWf_HeaderDtoCompiled As Func(Of RndvWf, WorkflowHeaderDTO)
            Get
                ' The check and the assignment are not locked. Concurrent first reads may each
                ' compile the expression; the delegates map identically, and the field keeps
                ' whichever one was assigned last.
                If _RndvWf_HeaderDtoCompiled Is Nothing Then _RndvWf_HeaderDtoCompiled = RndvWf_HeaderDto.Compile()
                Return _RndvWf_HeaderDtoCompiled
            End Get
        End Property

#End Region

#Region " Explicit mapping "

        ''' <summary>
        ''' Runs the compiled header projection in memory on an entity that is already loaded. A
        ''' Nothing source fails inside the delegate, because the lambda reads aSource.WF without a
        ''' check. The display-only header properties come back unset here, just as they do from a
        ''' query.
        ''' </summary>
        Friend Function Map(ByVal aSource As RndvWf) As WorkflowHeaderDTO
            Return RndvWf_HeaderDtoCompiled(aSource)
        End Function

        ''' <summary>
        ''' A full DTO carrying the header's values; its collections stay empty.
        ''' </summary>
        Friend Function Map(ByVal aSource As WorkflowHeaderDTO) As WorkflowFullDTO
            ' Also copies the header properties that the query projection leaves unset, such as
            ' CreatedByUsername, StatusStyle1, LifeCycleDescription and StatusDescription.
            ' Whatever a caller filled in on the header after the projection therefore carries
            ' over to the full DTO.
            Return New WorkflowFullDTO With {
                .ID = aSource.ID,
                .ShortDescription = aSource.ShortDescription,
                .Description = aSource.Description,
                .CreatedOn = aSource.CreatedOn,
                .CreatedBy = aSource.CreatedBy,
                .CreatedByUsername = aSource.CreatedByUsername,
                .StatusStyle1 = aSource.StatusStyle1,
                .ExecutionStartDate = aSource.ExecutionStartDate,
                .ExecutionEndDate = aSource.ExecutionEndDate,
                .LogHistory = aSource.LogHistory,
                .WorkflowTemplate = aSource.WorkflowTemplate,
                .WorkflowTemplateVersion = aSource.WorkflowTemplateVersion,
                .WorkflowTemplateShortDescription = aSource.WorkflowTemplateShortDescription,
                .ModifyReason = aSource.ModifyReason,
                .LifeCycleDescription = aSource.LifeCycleDescription,
                .LifeCycle = aSource.LifeCycle,
                .LifecycleVersion = aSource.LifecycleVersion,
                .Status = aSource.Status,
                .StatusDescription = aSource.StatusDescription,
                .AllowModify = aSource.AllowModify,
                .Active = aSource.Active,
                .AccessRight = aSource.AccessRight
            }
        End Function

        ''' <summary>
        ''' Writes the columns a user edits on an existing workflow. Key, template, creation and
        ''' life-cycle columns are left as they are; status changes go through the status engine.
        ''' </summary>
        Friend Sub Map(ByVal source As WorkflowFullDTO, ByVal destination As RndvWf)
            ' Both arguments are checked before any column is written. A Nothing argument throws
            ' with the destination still untouched, so the tracked entity is never left half
            ' updated.
            If source Is Nothing Then
                Throw New ArgumentNullException("source")
            End If

            If destination Is Nothing Then
                Throw New ArgumentNullException("destination")
            End If

            ' Only the seven assignments below change the entity. ALLOW_MODIFY and AR are not
            ' written either, so edits to AllowModify or AccessRight on the DTO are dropped
            ' without an error.
            destination.SHORT_DESC = source.ShortDescription
            destination.DESCRIPTION = source.Description
            destination.EXEC_START_DATE = source.ExecutionStartDate
            destination.EXEC_END_DATE = source.ExecutionEndDate
            destination.LOG_HS = source.LogHistory
            ' ModifyReason goes to LAST_COMMENT, the same column both projections read back into
            ' ModifyReason. A load, edit and save cycle therefore keeps the comment text.
            destination.LAST_COMMENT = source.ModifyReason
            ' ACTIVE is the only flag this method writes back, so it is how a user's change to
            ' Active on the DTO reaches the stored workflow.
            destination.ACTIVE = source.Active
        End Sub

#End Region

    End Class
End Namespace
