' Copies material-at-location data between a full DTO, the location header DTO and the EF entity
' RndvMaterialLo. Map moves the material fields from the DTO into the entity as a partial update.
' AssignProperties fills the header fields of a MaterialLocationFullDTO from a separate
' LocationHeaderDTO. Both methods log through PostSharp's LogMethod attribute.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports PostSharp.Patterns.Diagnostics
Namespace ModelAssemblers
Public Class MaterialPlantAssembler

    <LogMethod>
    Public Sub Map(aSource As MaterialLocationFullDTO, aDestination As RndvMaterialLo)

        ' Only aSource is validated. aDestination must also be non-null, because the first
        ' assignment reads and writes its members.
        If aSource Is Nothing Then
            Throw New ArgumentNullException(NameOf(aSource))
        End If

        ' Every line below follows the same rule: a DTO value that is Nothing keeps the entity's
        ' current value. For example, if IssueUOM is Nothing, ISSUE_UOM stays as loaded, while
        ' "KG" would replace it. As a result, this method can never set a column back to Nothing.
        aDestination.ISSUE_UOM = If(aSource.IssueUOM IsNot Nothing, aSource.IssueUOM, aDestination.ISSUE_UOM)
        aDestination.ASSEMBLY_SCRAP = If(aSource.AssemblyScrap IsNot Nothing, aSource.AssemblyScrap, aDestination.ASSEMBLY_SCRAP)
        aDestination.COMPONENT_SCRAP = If(aSource.ComponentScrap IsNot Nothing, aSource.ComponentScrap, aDestination.COMPONENT_SCRAP)
        aDestination.LEAD_TIME_OFFSET = If(aSource.LeadTimeOffset IsNot Nothing, aSource.LeadTimeOffset, aDestination.LEAD_TIME_OFFSET)
        aDestination.RELEVENCY_TO_COSTING = If(aSource.RelevencyToCosting IsNot Nothing, aSource.RelevencyToCosting, aDestination.RELEVENCY_TO_COSTING)
        aDestination.BULK_MATERIAL = If(aSource.BulkMaterial IsNot Nothing, aSource.BulkMaterial, aDestination.BULK_MATERIAL)
        aDestination.ITEM_CATEGORY = If(aSource.ItemCategory IsNot Nothing, aSource.ItemCategory, aDestination.ITEM_CATEGORY)
        aDestination.ISSUE_LOCATION = If(aSource.IssueLocation IsNot Nothing, aSource.IssueLocation, aDestination.ISSUE_LOCATION)
        aDestination.DISCONTINUATION_INDICATOR = If(aSource.DiscontinuationIndicator IsNot Nothing, aSource.DiscontinuationIndicator, aDestination.DISCONTINUATION_INDICATOR)
        aDestination.DISCONTINUATION_DATE = If(aSource.DiscontinuationDate IsNot Nothing, aSource.DiscontinuationDate, aDestination.DISCONTINUATION_DATE)
        aDestination.OPERATIONAL_STEP = If(aSource.OperationalStep IsNot Nothing, aSource.OperationalStep, aDestination.OPERATIONAL_STEP)
        aDestination.COMPONENT_SCRAP_SYNC = If(aSource.ComponentScrapSync IsNot Nothing, aSource.ComponentScrapSync, aDestination.COMPONENT_SCRAP_SYNC)
        aDestination.ACTUAL_STATUS = If(aSource.ActualStatus IsNot Nothing, aSource.ActualStatus, aDestination.ACTUAL_STATUS)
        ' Fields not listed here, such as keys and header data, are left untouched on the entity.
        aDestination.PLANNED_STATUS = If(aSource.PlannedStatus IsNot Nothing, aSource.PlannedStatus, aDestination.PLANNED_STATUS)

    End Sub


    ''' <summary>
    ''' Unlike Map, this overwrites every listed field unconditionally, so Nothing values from
    ''' aParent replace whatever the child held. A Nothing aParent fails on the first read.
    ''' </summary>
    <LogMethod>
    Public Sub AssignProperties(aChild As MaterialLocationFullDTO, aParent As LocationHeaderDTO)

        ' The child is treated as a LocationHeaderDTO, so these assignments set its inherited
        ' header members. Copying ID and UNIQUE_ID ties the child to the same location record as
        ' aParent.
        DirectCast(aChild, LocationHeaderDTO).ID = aParent.ID
        DirectCast(aChild, LocationHeaderDTO).ShortDescription = aParent.ShortDescription
        DirectCast(aChild, LocationHeaderDTO).Description = aParent.Description
        DirectCast(aChild, LocationHeaderDTO).LocationType = aParent.LocationType
        DirectCast(aChild, LocationHeaderDTO).TimeZone = aParent.TimeZone
        DirectCast(aChild, LocationHeaderDTO).EffectiveFrom = aParent.EffectiveFrom
        DirectCast(aChild, LocationHeaderDTO).EffectiveTill = aParent.EffectiveTill
        DirectCast(aChild, LocationHeaderDTO).LogHistory = aParent.LogHistory
        DirectCast(aChild, LocationHeaderDTO).UNIQUE_ID = aParent.UNIQUE_ID
        DirectCast(aChild, LocationHeaderDTO).ObjectType = aParent.ObjectType
        DirectCast(aChild, LocationHeaderDTO).LifeCycleVersion = aParent.LifeCycleVersion
        DirectCast(aChild, LocationHeaderDTO).LifeCycleDescription = aParent.LifeCycleDescription
        DirectCast(aChild, LocationHeaderDTO).StatusStyle1 = aParent.StatusStyle1
        DirectCast(aChild, LocationHeaderDTO).LifeCycle = aParent.LifeCycle
        DirectCast(aChild, LocationHeaderDTO).Status = aParent.Status
        DirectCast(aChild, LocationHeaderDTO).Active = aParent.Active
        DirectCast(aChild, LocationHeaderDTO).AllowModify = aParent.AllowModify
        DirectCast(aChild, LocationHeaderDTO).StatusDescription = aParent.StatusDescription

    End Sub

End Class
End Namespace
