' Turns an InfoCardFullDTO into the Entity Framework entity for the kind of record the info card
' belongs to. CreateInfoCardEntity chooses a builder from the two-letter InfoCardClass. Each
' private builder copies the shared display, access and life-cycle fields and writes ParentID into
' the owner key column of its entity type. Nothing is saved or attached to a context here: the
' caller receives a new entity typed as IEntity, or Nothing for an unrecognised class.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF


''' <summary>
''' Infocards factory class
''' </summary>
Public Class InfoCardFactory
    Implements IInfoCardFactory


    ''' <summary>
    ''' Six class codes are recognised: SC, SP, RQ, WS, PL and WF. Any other value, including
    ''' Nothing, leaves the result at its initial Nothing without an exception, so callers must
    ''' check the returned value.
    ''' </summary>
    Public Function CreateInfoCardEntity(ByVal aInfoCardDTO As Global.RnD.BusinessLayer.Interfaces.Model.InfoCardFullDTO) As IEntity Implements IInfoCardFactory.CreateInfoCardEntity
        Dim TmpInfoCardEntity As IEntity = Nothing
        ' The class code selects the builder, and for samples only it is also stored on the entity
        ' as IC_CLASS.
        Select Case aInfoCardDTO.InfoCardClass
            Case "SC" : TmpInfoCardEntity = CreateSampleInfoCard(aInfoCardDTO)
            Case "SP" : TmpInfoCardEntity = CreateSpecificationInfoCard(aInfoCardDTO)
            Case "RQ" : TmpInfoCardEntity = CreateRequestInfoCard(aInfoCardDTO)
            Case "WS" : TmpInfoCardEntity = CreateWorksheetInfoCard(aInfoCardDTO)
            Case "PL" : TmpInfoCardEntity = CreatePlateInfoCard(aInfoCardDTO)
            Case "WF" : TmpInfoCardEntity = CreateWorkflowInfoCard(aInfoCardDTO)
        End Select
        Return TmpInfoCardEntity
    End Function

    ''' <summary>
    ''' Builds a sample info card. ParentID, ID and InfoCardNodeNumber must hold values, because
    ''' .Value is read from each of them. This is the only builder that also copies MANUALLY_ADDED,
    ''' NEXT_II and IC_CLASS, and like the request builder it copies UNIQUE_ID.
    ''' </summary>
    Private Function CreateSampleInfoCard(ByVal aDto As InfoCardFullDTO) As RndvScIc
        Dim TmpResult As New RndvScIc() With {
                                .SC = aDto.ParentID.Value,
            .IC = aDto.ID.Value,
            .IP_VERSION = aDto.InfoProfileVersion,
            .DESCRIPTION = aDto.Description,
            .DSP_TITLE = aDto.DisplayTitle,
            .IC_SHORT_DESC = aDto.ShortDescription,
            .WINSIZE_X = aDto.WindowSizeX,
            .WINSIZE_Y = aDto.WindowSizeY,
            .MANUALLY_ADDED = aDto.IsManuallyAdded,
            .NEXT_II = aDto.NextInfoField,
            .IC_CLASS = aDto.InfoCardClass,
            .ICNODE = aDto.InfoCardNodeNumber.Value,
            .IS_PROTECTED = aDto.IsProtected,
            .HIDDEN = aDto.IsHidden,
            .LOG_HS = aDto.LogHistory,
            .ALLOW_MODIFY = aDto.AllowModify,
            .AR = aDto.AccessRight,
            .ACTIVE = aDto.Active,
            .LC = aDto.LifeCycle,
            .LC_VERSION = aDto.LifeCycleVersion,
            .SS = aDto.Status,
            .UNIQUE_ID = aDto.UNIQUE_ID
                                }
        Return TmpResult
    End Function

    ''' <summary>
    ''' Builds a specification info card, which is keyed by both the parent specification and its
    ''' version. Version must therefore hold a value, as well as ParentID, ID and
    ''' InfoCardNodeNumber. This builder does not copy UNIQUE_ID.
    ''' </summary>
    Private Function CreateSpecificationInfoCard(ByVal aDto As InfoCardFullDTO) As RndvSpIc
        Dim TmpSpecInfocard As New RndvSpIc() With {
                            .SP = aDto.ParentID.Value,
                .SP_VERSION = aDto.Version.Value,
            .IC = aDto.ID.Value,
            .IP_VERSION = aDto.InfoProfileVersion,
            .DESCRIPTION = aDto.Description,
            .DSP_TITLE = aDto.DisplayTitle,
            .IC_SHORT_DESC = aDto.ShortDescription,
            .WINSIZE_X = aDto.WindowSizeX,
            .WINSIZE_Y = aDto.WindowSizeY,
            .ICNODE = aDto.InfoCardNodeNumber.Value,
            .IS_PROTECTED = aDto.IsProtected,
            .HIDDEN = aDto.IsHidden,
            .LOG_HS = aDto.LogHistory,
            .ALLOW_MODIFY = aDto.AllowModify,
            .AR = aDto.AccessRight,
            .ACTIVE = aDto.Active,
            .LC = aDto.LifeCycle,
            .LC_VERSION = aDto.LifeCycleVersion,
            .SS = aDto.Status
                        }
        Return TmpSpecInfocard
    End Function

    ''' <summary>
    ''' Builds a request info card with the same shared fields as the sample builder, including
    ''' UNIQUE_ID. It leaves out the manual-add, next info field and class columns.
    ''' </summary>
    Private Function CreateRequestInfoCard(ByVal aDto As InfoCardFullDTO) As RndvRqIc
        Dim TmpResult As New RndvRqIc() With {
                                .RQ = aDto.ParentID.Value,
            .IC = aDto.ID.Value,
            .IP_VERSION = aDto.InfoProfileVersion,
            .DESCRIPTION = aDto.Description,
            .DSP_TITLE = aDto.DisplayTitle,
            .IC_SHORT_DESC = aDto.ShortDescription,
            .WINSIZE_X = aDto.WindowSizeX,
            .WINSIZE_Y = aDto.WindowSizeY,
            .ICNODE = aDto.InfoCardNodeNumber.Value,
            .IS_PROTECTED = aDto.IsProtected,
            .HIDDEN = aDto.IsHidden,
            .LOG_HS = aDto.LogHistory,
            .ALLOW_MODIFY = aDto.AllowModify,
            .AR = aDto.AccessRight,
            .ACTIVE = aDto.Active,
            .LC = aDto.LifeCycle,
            .LC_VERSION = aDto.LifeCycleVersion,
            .SS = aDto.Status,
            .UNIQUE_ID = aDto.UNIQUE_ID
                            }
        Return TmpResult
    End Function

    ''' <summary>
    ''' Builds a worksheet info card from the shared fields only, with ParentID as the WS key.
    ''' UNIQUE_ID is not copied.
    ''' </summary>
    Private Function CreateWorksheetInfoCard(ByVal aDto As InfoCardFullDTO) As RndvWsIc
        Dim TmpSpecInfocard As New RndvWsIc() With {
                            .WS = aDto.ParentID.Value,
            .IC = aDto.ID.Value,
            .IP_VERSION = aDto.InfoProfileVersion,
            .DESCRIPTION = aDto.Description,
            .DSP_TITLE = aDto.DisplayTitle,
            .IC_SHORT_DESC = aDto.ShortDescription,
            .WINSIZE_X = aDto.WindowSizeX,
            .WINSIZE_Y = aDto.WindowSizeY,
            .ICNODE = aDto.InfoCardNodeNumber.Value,
            .IS_PROTECTED = aDto.IsProtected,
            .HIDDEN = aDto.IsHidden,
            .LOG_HS = aDto.LogHistory,
            .ALLOW_MODIFY = aDto.AllowModify,
            .AR = aDto.AccessRight,
            .ACTIVE = aDto.Active,
            .LC = aDto.LifeCycle,
            .LC_VERSION = aDto.LifeCycleVersion,
            .SS = aDto.Status
            }
        Return TmpSpecInfocard
    End Function

    ''' <summary>
    ''' Builds a plate info card from the shared fields only, with ParentID as the PL key. UNIQUE_ID
    ''' is not copied.
    ''' </summary>
    Private Function CreatePlateInfoCard(ByVal aDto As InfoCardFullDTO) As RndvPlIc
        Dim TmpSpecInfocard As New RndvPlIc() With {
                            .PL = aDto.ParentID.Value,
            .IC = aDto.ID.Value,
            .IP_VERSION = aDto.InfoProfileVersion,
            .DESCRIPTION = aDto.Description,
            .DSP_TITLE = aDto.DisplayTitle,
            .IC_SHORT_DESC = aDto.ShortDescription,
            .WINSIZE_X = aDto.WindowSizeX,
            .WINSIZE_Y = aDto.WindowSizeY,
            .ICNODE = aDto.InfoCardNodeNumber.Value,
            .IS_PROTECTED = aDto.IsProtected,
            .HIDDEN = aDto.IsHidden,
            .LOG_HS = aDto.LogHistory,
            .ALLOW_MODIFY = aDto.AllowModify,
            .AR = aDto.AccessRight,
            .ACTIVE = aDto.Active,
            .LC = aDto.LifeCycle,
            .LC_VERSION = aDto.LifeCycleVersion,
            .SS = aDto.Status
            }
        Return TmpSpecInfocard
    End Function

    ''' <summary>
    ''' Builds a workflow info card. Besides the shared fields, it copies the step status and the
    ''' execution start and end dates from the DTO without checking them. It does not copy
    ''' UNIQUE_ID.
    ''' </summary>
    Private Function CreateWorkflowInfoCard(ByVal aDto As InfoCardFullDTO) As RndvWfIc
        Dim TmpSpecInfocard As New RndvWfIc() With {
                                .WF = aDto.ParentID.Value,
            .IC = aDto.ID.Value,
            .IP_VERSION = aDto.InfoProfileVersion,
            .DESCRIPTION = aDto.Description,
            .DSP_TITLE = aDto.DisplayTitle,
            .IC_SHORT_DESC = aDto.ShortDescription,
            .WINSIZE_X = aDto.WindowSizeX,
            .WINSIZE_Y = aDto.WindowSizeY,
            .ICNODE = aDto.InfoCardNodeNumber.Value,
            .IS_PROTECTED = aDto.IsProtected,
            .HIDDEN = aDto.IsHidden,
            .LOG_HS = aDto.LogHistory,
            .ALLOW_MODIFY = aDto.AllowModify,
            .AR = aDto.AccessRight,
            .ACTIVE = aDto.Active,
            .LC = aDto.LifeCycle,
            .LC_VERSION = aDto.LifeCycleVersion,
            .SS = aDto.Status,
            .STEP_SS = aDto.StepStatus,
            .EXEC_START_DATE = aDto.ExecutionStartDate,
            .EXEC_END_DATE = aDto.ExecutionEndDate
                            }
        Return TmpSpecInfocard
    End Function
End Class
