' Turns specification info card records from the EF model into header and full DTOs, and writes
' editable card properties from a stub back onto a record. Map gives the lighter header view,
' while MapToFull adds display title, frequency, life cycle and the card's ordered attribute list.
' MapInfoCardProperties works in the reverse direction. Related life cycle, status and info
' profile rows are read through navigation properties, and each of these may be Nothing, which
' gives Nothing for the values taken from it.
Imports System.Diagnostics.CodeAnalysis
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports AutoMapper

Namespace ModelAssemblers
Public Class SpecificationInfoCardAssembler

    ''' <summary>
    ''' Copies the card's own columns one to one. The life cycle and status descriptions, the status
    ''' style and the info profile effective date come from related rows and stay Nothing when those
    ''' rows are absent.
    ''' </summary>
    <ExcludeFromCodeCoverage>
    Friend Function Map(ByVal aSpIc As SpecificationInfoCardRecord) As InfoCardHeaderDTO

        Return New InfoCardHeaderDTO With {
                .ParentID = aSpIc.SP,
                .SpecificationValue = aSpIc.SP_VALUE,
                .Version = aSpIc.SP_VERSION,
                .ID = aSpIc.IC,
                .ShortDescription = aSpIc.IC_SHORT_DESC,
                .InfoCardNodeNumber = aSpIc.ICNODE,
                .InfoProfileVersion = aSpIc.IP_VERSION,
                .Description = aSpIc.DESCRIPTION,
                .WindowSizeX = aSpIc.WINSIZE_X,
                .WindowSizeY = aSpIc.WINSIZE_Y,
                .ImageLink = aSpIc.IMG_LINK,
                .Active = aSpIc.ACTIVE,
                .AllowModify = aSpIc.ALLOW_MODIFY,
                .AccessRight = aSpIc.AR,
                .IsHidden = aSpIc.HIDDEN,
                .IsProtected = aSpIc.IS_PROTECTED,
                .LogHistory = aSpIc.LOG_HS,
                .LifeCycleDescription = If(aSpIc.RndvLc Is Nothing, Nothing, aSpIc.RndvLc.DESCRIPTION),
                .Status = aSpIc.SS,
                .StatusDescription = If(aSpIc.RndvSs Is Nothing, Nothing, aSpIc.RndvSs.DESCRIPTION),
                .UNIQUE_ID = aSpIc.UNIQUE_ID,
                .IpEffectiveDateTime = If(aSpIc.RndvIp Is Nothing, Nothing, aSpIc.RndvIp.EFFECTIVE_FROM),
                .StatusStyle1 = If(aSpIc.RndvSs Is Nothing, Nothing, aSpIc.RndvSs.SS_STYLE1)
            }
    End Function

    <ExcludeFromCodeCoverage>
    Friend Function MapToFull(ByVal aSpIc As SpecificationInfoCardRecord) As InfoCardFullDTO

        ' DisplayTitle falls back to DESCRIPTION when DSP_TITLE is Nothing, and IsManuallyAdded is
        ' True only for the Manual frequency type. Attributes are sorted by node and then by
        ' sequence, so (node 2, seq 1), (1, 5), (1, 2) come out as (1, 2), (1, 5), (2, 1). Each
        ' attribute takes its parent id and node from the card. When an attribute's definition row
        ' is missing, it gets an empty description, not protected, single valued, no new values,
        ' stored flag "0", no value list and run mode "H".
        Return New InfoCardFullDTO With {
            .ParentID = aSpIc.SP,
            .SpecificationValue = aSpIc.SP_VALUE,
            .Version = aSpIc.SP_VERSION,
            .ID = aSpIc.IC,
            .ShortDescription = aSpIc.IC_SHORT_DESC,
            .DisplayTitle = If(aSpIc.DSP_TITLE Is Nothing, aSpIc.DESCRIPTION, aSpIc.DSP_TITLE),
            .FrequencyType = aSpIc.FREQ_TP,
            .InfoCardNodeNumber = aSpIc.ICNODE,
            .InfoProfileVersion = aSpIc.IP_VERSION,
            .Description = aSpIc.DESCRIPTION,
            .WindowSizeX = aSpIc.WINSIZE_X,
            .WindowSizeY = aSpIc.WINSIZE_Y,
            .Active = aSpIc.ACTIVE,
            .ImageLink = aSpIc.IMG_LINK,
            .AllowModify = aSpIc.ALLOW_MODIFY,
            .AccessRight = aSpIc.AR,
            .IsHidden = aSpIc.HIDDEN,
            .IsProtected = aSpIc.IS_PROTECTED,
            .IsManuallyAdded = If(aSpIc.FREQ_TP = FrequencyType.Manual, NullableBool.True, NullableBool.False),
            .LogHistory = aSpIc.LOG_HS,
            .LifeCycleDescription = If(aSpIc.RndvLc Is Nothing, Nothing, aSpIc.RndvLc.DESCRIPTION),
            .Status = aSpIc.SS,
            .StatusDescription = If(aSpIc.RndvSs Is Nothing, Nothing, aSpIc.RndvSs.DESCRIPTION),
            .UNIQUE_ID = aSpIc.UNIQUE_ID,
            .StatusStyle1 = If(aSpIc.RndvSs Is Nothing, Nothing, aSpIc.RndvSs.SS_STYLE1),
            .LifeCycle = aSpIc.LC,
            .LifeCycleVersion = aSpIc.LC_VERSION,
            .IpEffectiveDateTime = If(aSpIc.RndvIp Is Nothing, Nothing, aSpIc.RndvIp.EFFECTIVE_FROM),
            .Attributes = aSpIc.RndvSpIcAus _
                .OrderBy(Function(lAu) lAu.ICNODE) _
                .ThenBy(Function(lAu) lAu.AUSEQ) _
                .Select(Function(lAu) New AttributeDTO With {
                   .ShortDescription = If(lAu.RndvAu Is Nothing, Nothing, lAu.RndvAu.SHORT_DESC),
                    .ParentId = aSpIc.IC,
                    .ParentNode = aSpIc.ICNODE,
                    .ID = lAu.AU,
                    .ObjectVersion = lAu.AU_VERSION,
                    .Sequence = lAu.AUSEQ,
                    .Value = lAu.VALUE,
                    .Description = If(lAu.RndvAu Is Nothing, "", lAu.RndvAu.DESCRIPTION),
                    .IsProtected = If(lAu.RndvAu Is Nothing, ThreeState.No, lAu.RndvAu.IS_PROTECTED),
                    .IsSingleValued = If(lAu.RndvAu Is Nothing, NullableBool.True, lAu.RndvAu.SINGLE_VALUED),
                    .AllowsNewValues = If(lAu.RndvAu Is Nothing, NullableBool.False, lAu.RndvAu.NEW_VAL_ALLOWED),
                    .IsStoredInDb = If(lAu.RndvAu Is Nothing, "0", lAu.RndvAu.STORE_DB),
                    .ValueListType = If(lAu.RndvAu Is Nothing, ValueListType.None, lAu.RndvAu.VALUE_LIST_TP),
                    .RunMode = If(lAu.RndvAu Is Nothing, "H", lAu.RndvAu.RUN_MODE),
                    .Service = If(lAu.RndvAu Is Nothing, Nothing, lAu.RndvAu.SERVICE),
                    .CfValue = If(lAu.RndvAu Is Nothing, Nothing, lAu.RndvAu.CF_VALUE),
                    .CommentRequired = If(lAu.RndvAu Is Nothing, NullableBool.NULL, lAu.RndvAu.COMMENT_REQUIRED)
                }) _
        .ToList()}
    End Function

    ''' <summary>
    ''' Overwrites the record's editable info card columns in place with the stub's values. Columns
    ''' not set here, such as status, life cycle and UNIQUE_ID, keep their current values.
    ''' </summary>
    Public Sub MapInfoCardProperties(ByVal aSource As InfoCardStub, ByVal aDestination As SpecificationInfoCardRecord)
        aDestination.DESCRIPTION = aSource.Description
        aDestination.HIDDEN = aSource.IsHidden
        aDestination.IMG_LINK = aSource.ImageLink
        aDestination.IS_PROTECTED = aSource.IsProtected
        aDestination.IP_VERSION = aSource.InfoProfileVersion
        aDestination.WINSIZE_X = aSource.WinSizeX
        aDestination.WINSIZE_Y = aSource.WinSizeY
        aDestination.IC_SHORT_DESC = aSource.ShortDescription
        aDestination.FREQ_TP = aSource.FrequencyType
        ' The test reads the frequency type assigned just above, so a card switched to Manual
        ' keeps its stored DSP_TITLE. Any other type takes the stub's title, even a Nothing one,
        ' and MapToFull then shows DESCRIPTION in its place.
        If aDestination.FREQ_TP <> FrequencyType.Manual Then
            aDestination.DSP_TITLE = aSource.DisplayTitle
        End If
    End Sub

    Friend Function Map(ByVal aHeader As InfoCardHeaderDTO) As InfoCardFullDTO

        ' Needs a header-to-full mapping to be configured on AutoMapper's static Mapper before
        ' this runs, or AutoMapper throws.
        Return Mapper.Map(Of InfoCardHeaderDTO, InfoCardFullDTO)(aHeader)

    End Function

End Class
End Namespace
