Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Converts a workflow's info card records (RndvWfIc) to full DTOs.
    ''' </summary>
    Public Class WorkflowInfoCardAssembler

        ''' <summary>
        ''' The display title falls back to DESCRIPTION when DSP_TITLE is Nothing; life cycle and
        ''' status descriptions stay Nothing when their rows are absent. Attributes are ordered by
        ''' sequence; info fields and access rights are filled by the caller.
        ''' </summary>
        Friend Function MapToFull(ByVal aWfIc As RndvWfIc) As InfoCardFullDTO
            Return New InfoCardFullDTO With {
                .ParentID = aWfIc.WF,
                .ID = aWfIc.IC,
                .ShortDescription = aWfIc.SHORT_DESC,
                .DisplayTitle = If(aWfIc.DSP_TITLE Is Nothing, aWfIc.DESCRIPTION, aWfIc.DSP_TITLE),
                .FrequencyType = aWfIc.FREQ_TP,
                .InfoCardNodeNumber = aWfIc.ICNODE,
                .InfoProfileVersion = aWfIc.IP_VERSION,
                .Description = aWfIc.DESCRIPTION,
                .WindowSizeX = aWfIc.WINSIZE_X,
                .WindowSizeY = aWfIc.WINSIZE_Y,
                .ExecutionStartDate = aWfIc.EXEC_START_DATE,
                .ExecutionEndDate = aWfIc.EXEC_END_DATE,
                .StepStatus = aWfIc.STEP_SS,
                .Active = aWfIc.ACTIVE,
                .ImageLink = aWfIc.IMG_LINK,
                .AllowModify = aWfIc.ALLOW_MODIFY,
                .AccessRight = aWfIc.AR,
                .IsHidden = aWfIc.HIDDEN,
                .IsProtected = aWfIc.IS_PROTECTED,
                .LogHistory = aWfIc.LOG_HS,
                .LifeCycle = aWfIc.LC,
                .LifecycleVersion = aWfIc.LC_VERSION,
                .LifeCycleDescription = If(aWfIc.RndvLc Is Nothing, Nothing, aWfIc.RndvLc.DESCRIPTION),
                .Status = aWfIc.SS,
                .StatusDescription = If(aWfIc.RndvSs Is Nothing, Nothing, aWfIc.RndvSs.DESCRIPTION),
                .StatusStyle1 = If(aWfIc.RndvSs Is Nothing, Nothing, aWfIc.RndvSs.SS_STYLE1),
                .UNIQUE_ID = aWfIc.UNIQUE_ID,
                .IpEffectiveDateTime = If(aWfIc.RndvIp Is Nothing, Nothing, aWfIc.RndvIp.EFFECTIVE_FROM),
                .Attributes = aWfIc.RndvWfIcAus.OrderBy(Function(lAu) lAu.AUSEQ).Select(CustomMapper.RndvWfIcAu_DtoCompiled).ToList()
            }
        End Function

    End Class
End Namespace
