' Copies one RndvEnIc row field by field into a new InfoCardFullDTO, taking the status style from
' the row's related RndvSs record.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.SCC.EF.ModelAssemblers

Namespace ModelAssemblers

Public Class EnquiryInfoCardAssembler

    ''' <summary>
    ''' The argument must not be Nothing, since every property read dereferences it.
    ''' </summary>
    Friend Function MapToFull(aEnIc As RndvEnIc) As InfoCardFullDTO
        Dim l_ReturnObject As New InfoCardFullDTO

        With l_ReturnObject
            ' EN fills ParentID and IC fills ID.
            .ParentID = aEnIc.EN
            .ID = aEnIc.IC
            .ShortDescription = aEnIc.IC_SHORT_DESC
            .InfoCardNodeNumber = aEnIc.ICNODE
            .InfoProfileVersion = aEnIc.IP_VERSION
            .Description = aEnIc.DESCRIPTION
            .WindowSizeX = aEnIc.WINSIZE_X
            .WindowSizeY = aEnIc.WINSIZE_Y
            .Active = aEnIc.ACTIVE
            .ImageLink = aEnIc.IMG_LINK
            .AllowModify = aEnIc.ALLOW_MODIFY
            .AccessRight = aEnIc.AR
            .IsHidden = aEnIc.HIDDEN
            .IsProtected = aEnIc.IS_PROTECTED
            .LogHistory = aEnIc.LOG_HS
            .Status = aEnIc.SS
            .UNIQUE_ID = aEnIc.UNIQUE_ID
            ' When RndvSs is Nothing, StatusStyle1 stays Nothing instead of throwing.
            .StatusStyle1 = aEnIc.RndvSs?.SS_STYLE1
            .LifeCycle = aEnIc.LC
            .LifeCycleVersion = aEnIc.LC_VERSION

        End With

        Return l_ReturnObject

    End Function

End Class

End Namespace
