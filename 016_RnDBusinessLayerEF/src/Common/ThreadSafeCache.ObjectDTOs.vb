' Each method lazily fills a keyed store of DTOs so that repeated lookups of the same record reuse
' one loaded object instead of calling the business object factory again. Every method calls
' GetOrAdd on its store with a key and a lambda. The key is a plain decimal id, a
' ConfigurationalObjectIdentifier built from an id with or without a version, or a string. The
' lambda runs the factory load only when the key is absent, and it uses the captured method
' arguments rather than its own parameter. Some stores are reached by more than one method; the
' workflow store, for example, is filled by both workflow methods.
Imports RnD.Common.Common
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SCC.Model

Namespace Common
    Partial Public NotInheritable Class ThreadSafeCache

        ''' <summary>
        ''' A caller that already holds the DTO can seed the cache through aWorkflow. The seed is
        ''' stored only when the id is not yet cached. If the id is already present, the cached
        ''' object is returned and the seed is ignored. When aWorkflow is Nothing, Workflow.GetFull
        ''' loads the DTO.
        ''' </summary>
        Public Function GetOrAddWorkflowFullDTO(aWorkflowId As Decimal, aBusinessObjectFactory As BusinessObjectFactory, Optional aWorkflow As WorkflowFullDTO = Nothing) As WorkflowFullDTO
            Return mWorkflowFullDTOCache.GetOrAdd(aWorkflowId, Function(x) If(aWorkflow, aBusinessObjectFactory.Workflow.GetFull(aWorkflowId)))
        End Function

        ''' <summary>
        ''' This uses the same seeding rule as the workflow method: a supplied aRequest is stored
        ''' only for an uncached id, and otherwise the cached DTO wins.
        ''' </summary>
        Public Function GetOrAddRequestFullDTO(aRequestId As Decimal, aBusinessObjectFactory As BusinessObjectFactory, Optional aRequest As RequestFullDTO = Nothing) As RequestFullDTO
            Return mRequestFullDTOCache.GetOrAdd(aRequestId, Function(x) If(aRequest, aBusinessObjectFactory.Request.GetFull(aRequestId)))
        End Function

        ''' <summary>
        ''' A supplied aChart takes the place of the factory load only on a cache miss.
        ''' </summary>
        Public Function GetOrAddChartFullDTO(aChartId As Decimal, aBusinessObjectFactory As BusinessObjectFactory, Optional aChart As ChartFullDTO = Nothing) As ChartFullDTO
            Return mChartFullDTOCache.GetOrAdd(aChartId, Function(x) If(aChart, aBusinessObjectFactory.Chart.GetFull(aChartId)))
        End Function

        ''' <summary>
        ''' A supplied aWorksheet takes the place of the factory load only on a cache miss.
        ''' </summary>
        Public Function GetOrAddWorksheetFullDTO(aWorksheetId As Decimal, aBusinessObjectFactory As BusinessObjectFactory, Optional aWorksheet As WorksheetFullDTO = Nothing) As WorksheetFullDTO
            Return mWorksheetFullDTOCache.GetOrAdd(aWorksheetId, Function(x) If(aWorksheet, aBusinessObjectFactory.Worksheet.GetFull(aWorksheetId)))
        End Function

        ''' <summary>
        ''' A supplied aPlate takes the place of the factory load only on a cache miss.
        ''' </summary>
        Public Function GetOrAddPlateFullDTO(aPlateId As Decimal, aBusinessObjectFactory As BusinessObjectFactory, Optional aPlate As PlateFullDTO = Nothing) As PlateFullDTO
            Return mPlateFullDTOCache.GetOrAdd(aPlateId, Function(x) If(aPlate, aBusinessObjectFactory.Plate.GetFull(aPlateId)))
        End Function

        Public Function GetOrAddSchedulerTemplateFullDTO(aSchedulerTemplateId As Decimal, aSchedulerTemplateVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As SchedulerTemplateFullDTO
            ' The key is id plus version, so each version of a template is cached as a separate
            ' entry. The factory is asked for the same id and version.
            Return mSchedulerTemplateFullDTOCache.GetOrAdd(New ConfigurationalObjectIdentifier(aSchedulerTemplateId, aSchedulerTemplateVersion), Function(x) aBusinessObjectFactory.SchedulerTemplate.GetFull(aSchedulerTemplateId, aSchedulerTemplateVersion))
        End Function

        Public Function GetOrAddFrameFullDTO(aFrameId As Decimal, aFrameVersion As Decimal, aFrameContext As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As FrameFullDTO
            ' aFrameContext is not part of the key. The first frame loaded for an id and version
            ' is returned for every later context. Frames come from the Belmebex factory.
            Return mFrameFullDTOCache.GetOrAdd(New ConfigurationalObjectIdentifier(aFrameId, aFrameVersion), Function(x) aBusinessObjectFactory.Belmebex.Frame.GetFull(aFrameId, aFrameVersion, aFrameContext))
        End Function

        ''' <summary>
        ''' The result of Sample.GetHeader is stored in the store typed for SampleFullDTO. Later
        ''' lookups of that sample id get this header-loaded object back.
        ''' </summary>
        Public Function GetOrAddSampleHeaderDTO(aSampleId As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As SampleFullDTO
            Return mSampleFullDTOCache.GetOrAdd(aSampleId, Function(x) aBusinessObjectFactory.Sample.GetHeader(aSampleId))
        End Function

        ''' <summary>
        ''' This method shares mWorkflowFullDTOCache with GetOrAddWorkflowFullDTO and loads through
        ''' the same Workflow.GetFull call. Both methods therefore return the same cached object for
        ''' an id. Whichever runs first decides whether a caller's seed or a factory load is stored.
        ''' </summary>
        Public Function GetOrAddWorkflowHeaderDTO(aWorkflowId As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As WorkflowFullDTO
            Return mWorkflowFullDTOCache.GetOrAdd(aWorkflowId, Function(x) aBusinessObjectFactory.Workflow.GetFull(aWorkflowId))
        End Function

        ''' <summary>
        ''' This method takes the Belmebex factory interface directly rather than
        ''' BusinessObjectFactory. The key is spec id plus version, and the full specification is
        ''' loaded.
        ''' </summary>
        Public Function GetOrAddSpecHeaderDTO(aSpecId As Decimal, aSpecVersion As Decimal, aBusinessObjectFactory As RnD.BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory) As SpecificationFullDTO
            Return mSpecificationFullDTOCache.GetOrAdd(New ConfigurationalObjectIdentifier(aSpecId, aSpecVersion), Function(x) aBusinessObjectFactory.Specification.GetFull(aSpecId, aSpecVersion))
        End Function

        ''' <summary>
        ''' The single-argument ConfigurationalObjectIdentifier is used, so the key is the enquiry
        ''' id alone. The loader is the SCC factory interface.
        ''' </summary>
        Public Function GetOrAddEnquiryHeaderDTO(aEnquiryId As Decimal, aBusinessObjectFactory As RnD.BusinessLayer.Interfaces.SCC.ISCCBusinessObjectFactory) As EnquiryFullDTO
            Return mEnquiryFullDTOCache.GetOrAdd(New ConfigurationalObjectIdentifier(aEnquiryId), Function(x) aBusinessObjectFactory.Enquiry.GetFull(aEnquiryId))
        End Function

        ''' <summary>
        ''' The key is id plus version. The value comes from SampleType.GetFull but is returned as
        ''' SampleTypeHeaderDTO.
        ''' </summary>
        Public Function GetOrAddSampleTypeFullDTO(aSampleTypeId As Decimal, aSampleTypeVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As SampleTypeHeaderDTO
            Return mSampleTypeFullDTOCache.GetOrAdd(New ConfigurationalObjectIdentifier(aSampleTypeId, aSampleTypeVersion), Function(x) aBusinessObjectFactory.SampleType.GetFull(aSampleTypeId, aSampleTypeVersion))
        End Function

        ''' <summary>
        ''' The entry is cached under the request type id and version, but it is loaded from the
        ''' RequestTemplate member of the factory.
        ''' </summary>
        Public Function GetOrAddRequestTypeFullDTO(aRequestTypeId As Decimal, aRequestTypeVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As RequestTemplateHeaderDTO
            Return mRequestTypeFullDTOCache.GetOrAdd(New ConfigurationalObjectIdentifier(aRequestTypeId, aRequestTypeVersion), Function(x) aBusinessObjectFactory.RequestTemplate.GetFull(aRequestTypeId, aRequestTypeVersion))
        End Function

        Public Function GetOrAddDocumentDTO(aDc As Decimal, aVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As DocumentDTO
            ' Unlike its siblings, this cache is keyed by a string. For example, aDc 12 and
            ' aVersion 3 give the key "12,3". The factory still receives the id and version.
            Return mDocumentDTOCache.GetOrAdd($"{aDc},{aVersion}", Function(x) aBusinessObjectFactory.Document.GetFull(aDc, aVersion))
        End Function

        ''' <summary>
        ''' The key is info field id plus version, so each version is a separate entry.
        ''' </summary>
        Public Function GetOrAddInfoFieldDefinition(aIe As Decimal, aVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO
            Return mInfoFieldDefinitionDTOCache.GetOrAdd(New ConfigurationalObjectIdentifier(aIe, aVersion), Function(x) aBusinessObjectFactory.InfoFieldDefinition.GetFull(aIe, aVersion))
        End Function

        ''' <summary>
        ''' The key is info profile id plus version, so each version is a separate entry.
        ''' </summary>
        Public Function GetOrAddInfoProfile(aIp As Decimal, aVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As RnD.BusinessLayer.Interfaces.InfoProfileFullDTO
            Return mInfoProfileDTOCache.GetOrAdd(New ConfigurationalObjectIdentifier(aIp, aVersion), Function(x) aBusinessObjectFactory.InfoProfile.GetFull(aIp, aVersion))
        End Function

#Region "Belmebex"

        Public Function GetOrAddMaterialDTO(aMaterialId As Decimal, aBusinessObjectFactory As IBelmebexBusinessObjectFactory) As MaterialDTO
            ' Keyed by the material id alone.
            Return mMaterialDTOCache.GetOrAdd(New ConfigurationalObjectIdentifier(aMaterialId), Function(x) aBusinessObjectFactory.Material.GetFull(aMaterialId))
        End Function

#End Region

    End Class
End Namespace
