' Turns an entity record handed in by callers into the matching customization object, a wrapper
' built by Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance from a DTO. The entry
' point unwraps any Entity Framework proxy type, dispatches on the exact record type, and for
' child records (info cards, info fields, parameter groups, parameters, methods) first resolves
' the owning object and then walks down to the child by id and node number. Each loader fetches
' its DTO through Session.Cache and throws a translated BusinessException when that yields
' Nothing. For some kinds it reuses a wrapper kept in a per-kind dictionary on Session.Cache, so
' repeated lookups return the same object. One lazily built BusinessObjectFactory is shared by all
' loaders and passed into each cache call.
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.Model.Interfaces
Imports System.Data.Entity.Core.Objects
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.SCC.Model
Imports RnD.Customizations.Interfaces.CustomizationInfo

Namespace CustomizationHelpers

    ''' <summary>
    ''' Session and GetTranslatedException come from SessionObject. The wrapper dictionaries are
    ''' reached through Session.Cache and are not held by this class.
    ''' </summary>
    Public Class CustomizationHelper
        Inherits SessionObject
        Implements ICustomizationHelper.ICustomizationHelper



        ''' <summary>
        ''' The session is handed to the base class and nothing else is set up here; the business
        ''' object factory is created later, on first use.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Returns Nothing for a Nothing entity. Otherwise the result has its API instance set
        ''' here, which covers the loaders that build a fresh wrapper without setting it. For child
        ''' records the API is set on the final child, not on the parents walked through on the way.
        ''' An unlisted record type makes GetCustomisationObject throw, so a caller gets Nothing, a
        ''' wrapper, or a BusinessException.
        ''' </summary>
        Public Function GetCustomizationObject(aEntity As Object) As ICustomizationObjectWithLifeCycle
            If aEntity Is Nothing Then Return Nothing
            ' Entity Framework may hand out dynamic proxy subclasses of the record classes.
            ' GetObjectType maps such a proxy back to the mapped record type and returns other
            ' types unchanged. This is needed because the dispatch below matches exact types only,
            ' and a proxy type would otherwise fall through to the exception.
            Dim lEntityType = ObjectContext.GetObjectType(aEntity.GetType())
            Dim lReturn = GetCustomisationObject(lEntityType, aEntity)
            lReturn.SetAPIInstance(Session.CustomizationObjectFactory.API)
            Return lReturn
        End Function

        ''' <summary>
        ''' Interface entry point that returns the same object as GetCustomizationObject, typed as
        ''' Object, so callers going through the interface must cast it themselves.
        ''' </summary>
        Public Function GetCustomizationObjectForEntity(aEntity As Object) As Object Implements ICustomizationHelper.ICustomizationHelper.GetCustomizationObjectForEntity
            Return GetCustomizationObject(aEntity)
        End Function

        ''' <summary>
        ''' Dispatches on the exact record type using Type equality, so a subclass of a listed
        ''' record does not match its base's Case. Each Case casts the record, reads its key columns
        ''' and returns. Versioned kinds pass VERSION, or SP_VERSION or FR_VERSION, along with the
        ''' id; parameter profiles and frames also pass CONTEXT values.
        ''' </summary>
        Private Function GetCustomisationObject(lEntityType As Type, lOriginalEntity As Object) As ICustomizationObjectWithLifeCycle
            Select Case lEntityType
                ' Sample sequence records map to the sample named by their SC column; the record's
                ' other columns play no part in the lookup.
                Case GetType(SampleSequenceRecord)
                    Dim lSC = CType(lOriginalEntity, SampleSequenceRecord)
                    Return GetSample(lSC.SC)
                ' Sample types are versioned, so the ST id and VERSION together pick which
                ' definition object is built.
                Case GetType(SampleTypeRecord)
                    Dim lSt = CType(lOriginalEntity, SampleTypeRecord)
                    Return GetSampleType(lSt.ST, lSt.VERSION)
                Case GetType(RequestTemplateRecord)
                    Dim lRt = CType(lOriginalEntity, RequestTemplateRecord)
                    Return GetRequestType(lRt.RT, lRt.VERSION)
                Case GetType(RndvScIi)
                    Dim iiValue = CType(lOriginalEntity, RndvScIi)
                    ' Info fields are never loaded directly. The owning sample is resolved first,
                    ' then its info card by IC and ICNODE, then the field by II and IINODE. For a
                    ' row with SC 100, ICNODE 1 and IINODE 2: sample 100 is loaded or taken from
                    ' the sample cache, its card at node 1 is found by IC, and the field at node 2
                    ' is found by II. The same walk is used below for worksheets, plates,
                    ' requests, specifications, enquiries, scheduler events and workflows.
                    Return GetSample(iiValue.SC).GetInfoCard(iiValue.IC, iiValue.ICNODE).GetInfoField(iiValue.II, iiValue.IINODE)
                Case GetType(RndvScIc)
                    Dim icSC = CType(lOriginalEntity, RndvScIc)
                    ' Info card records stop after the second step of that walk and return the
                    ' card itself.
                    Return GetSample(icSC.SC).GetInfoCard(icSC.IC, icSC.ICNODE)

                Case GetType(RndvWsIc)
                    Dim icWs = CType(lOriginalEntity, RndvWsIc)
                    ' Worksheet info cards and fields hang off the worksheet wrapper from
                    ' GetWorksheet, which is cached by worksheet id.
                    Return GetWorksheet(icWs.WS).GetInfoCard(icWs.IC, icWs.ICNODE)
                Case GetType(RndvWsIi)
                    Dim iiValue = CType(lOriginalEntity, RndvWsIi)
                    Return GetWorksheet(iiValue.WS).GetInfoCard(iiValue.IC, iiValue.ICNODE).GetInfoField(iiValue.II, iiValue.IINODE)

                Case GetType(RndvPlIc)
                    Dim plICValue = CType(lOriginalEntity, RndvPlIc)
                    ' Plate info cards and fields start from the id-cached plate wrapper, the same
                    ' one a plain plate record resolves to.
                    Return GetPlate(plICValue.PL).GetInfoCard(plICValue.IC, plICValue.ICNODE)
                Case GetType(RndvPlIi)
                    Dim plIIValue = CType(lOriginalEntity, RndvPlIi)
                    Return GetPlate(plIIValue.PL).GetInfoCard(plIIValue.IC, plIIValue.ICNODE).GetInfoField(plIIValue.II, plIIValue.IINODE)

                Case GetType(RndvScPg)
                    Dim icSCPg = CType(lOriginalEntity, RndvScPg)
                    ' Parameter groups are reached through the sample by PG and PGNODE; the
                    ' parameter and method cases below extend this same chain.
                    Return GetSample(icSCPg.SC).GetParameterGroup(icSCPg.PG, icSCPg.PGNODE)

                Case GetType(RndvScPa)
                    Dim icSCPa = CType(lOriginalEntity, RndvScPa)
                    Return GetSample(icSCPa.SC).GetParameterGroup(icSCPa.PG, icSCPa.PGNODE).GetParameter(icSCPa.PA, icSCPa.PANODE)

                Case GetType(RndvScMe)
                    Dim icSCMe = CType(lOriginalEntity, RndvScMe)
                    ' Methods need the full chain: sample SC, then group PG/PGNODE, then parameter
                    ' PA/PANODE, then method ME/MENODE. Each level is resolved from the object
                    ' returned by the level above, so all four key pairs must belong together.
                    Return GetSample(icSCMe.SC).GetParameterGroup(icSCMe.PG, icSCMe.PGNODE).GetParameter(icSCMe.PA, icSCMe.PANODE).GetMethod(icSCMe.ME, icSCMe.MENODE)

                Case GetType(RequestRecord)
                    Dim rqValue = CType(lOriginalEntity, RequestRecord)
                    ' Request records are keyed by RQ alone, so every record of one request
                    ' resolves to the single wrapper held in the request cache.
                    Return GetRequest(rqValue.RQ)

                Case GetType(RndvWs)
                    Dim rqValue = CType(lOriginalEntity, RndvWs)
                    ' Worksheet header records resolve to the whole worksheet wrapper, the same
                    ' object the worksheet info card cases start from.
                    Return GetWorksheet(rqValue.WS)

                Case GetType(RndvRqIc)
                    Dim rqICValue = CType(lOriginalEntity, RndvRqIc)
                    Return GetRequest(rqICValue.RQ).GetInfoCard(rqICValue.IC, rqICValue.ICNODE)
                Case GetType(RndvRqIi)
                    Dim rqIIValue = CType(lOriginalEntity, RndvRqIi)
                    Return GetRequest(rqIIValue.RQ).GetInfoCard(rqIIValue.IC, rqIIValue.ICNODE).GetInfoField(rqIIValue.II, rqIIValue.IINODE)

                Case GetType(RndvDc)
                    Dim dcValue = CType(lOriginalEntity, RndvDc)
                    ' Documents are versioned: DC together with VERSION picks both the DTO and the
                    ' cached wrapper.
                    Return GetDocument(dcValue.DC, dcValue.VERSION)
                Case GetType(RndvIe)
                    Dim ieValue = CType(lOriginalEntity, RndvIe)
                    ' Info field, info profile, method, parameter and attribute definitions are
                    ' loaded by id and version. None of them has a wrapper cache, so each call
                    ' yields a new wrapper over the cached DTO.
                    Return GetInfoFieldDefinition(ieValue.IE, ieValue.VERSION)
                Case GetType(RndvIp)
                    Dim ipValue = CType(lOriginalEntity, RndvIp)
                    Return GetInfoPofile(ipValue.IP, ipValue.VERSION)
                Case GetType(RndvMt)
                    Dim mtValue = CType(lOriginalEntity, RndvMt)
                    Return GetMethodDefinition(mtValue.MT, mtValue.VERSION)
                Case GetType(RndvPr)
                    Dim prValue = CType(lOriginalEntity, RndvPr)
                    Return GetParameterDefinition(prValue.PR, prValue.VERSION)
                Case GetType(RndvPp)
                    Dim ppValue = CType(lOriginalEntity, RndvPp)
                    ' A parameter profile is identified by id, version, context and five context
                    ' key strings. All eight values pass unchanged into the cache lookup and into
                    ' the not-found message.
                    Return GetParameterProfile(ppValue.PP, ppValue.VERSION, ppValue.CONTEXT, ppValue.CONTEXT_KEY1, ppValue.CONTEXT_KEY2, ppValue.CONTEXT_KEY3, ppValue.CONTEXT_KEY4, ppValue.CONTEXT_KEY5)
                Case GetType(RndvAu)
                    Dim auValue = CType(lOriginalEntity, RndvAu)
                    Return GetAttributeDefinition(auValue.AU, auValue.VERSION)
                Case GetType(RndvCh)
                    Dim chValue = CType(lOriginalEntity, RndvCh)
                    ' Charts are not versioned and resolve by CH alone.
                    Return GetChart(chValue.CH)
                Case GetType(RndvEq)
                    Dim eqValue = CType(lOriginalEntity, RndvEq)
                    Return GetEquipment(eqValue.EQ, eqValue.VERSION)
                Case GetType(RndvWt)
                    Dim wtValue = CType(lOriginalEntity, RndvWt)
                    Return GetWorksheetType(wtValue.WT, wtValue.VERSION)
                Case GetType(RndvPlt)
                    Dim pltValue = CType(lOriginalEntity, RndvPlt)
                    Return GetPlateType(pltValue.PT, pltValue.VERSION)
                Case GetType(RndvWp)
                    Dim wpValue = CType(lOriginalEntity, RndvWp)
                    ' Workspaces take a different path from the rest: their loader goes straight
                    ' to the factory, not through Session.Cache.
                    Return GetWorkspace(wpValue.WP)
                Case GetType(RndvSp)
                    Dim spValue = CType(lOriginalEntity, RndvSp)
                    ' Specifications carry their version in SP_VERSION rather than VERSION.
                    Return GetSpecification(spValue.SP, spValue.SP_VERSION)
                Case GetType(RndvSpIi)
                    Dim iiValue = CType(lOriginalEntity, RndvSpIi)
                    ' Specification info fields start from the (SP, SP_VERSION) pair, so fields of
                    ' different versions come from different specification wrappers.
                    Return GetSpecification(iiValue.SP, iiValue.SP_VERSION).GetInfoCard(iiValue.IC, iiValue.ICNODE).GetInfoField(iiValue.II, iiValue.IINODE)

                Case GetType(RndvSpIc)
                    Dim icValue = CType(lOriginalEntity, RndvSpIc)
                    Return GetSpecification(icValue.SP, icValue.SP_VERSION).GetInfoCard(icValue.IC, icValue.ICNODE)

                Case GetType(RndvEn)
                    Dim enValue = CType(lOriginalEntity, RndvEn)
                    ' Enquiries are not versioned and resolve by EN alone; their info cards and
                    ' fields below walk from the same cached wrapper.
                    Return GetEnquiry(enValue.EN)
                Case GetType(RndvEnIi)
                    Dim iiValue = CType(lOriginalEntity, RndvEnIi)
                    Return GetEnquiry(iiValue.EN).GetInfoCard(iiValue.IC, iiValue.ICNODE).GetInfoField(iiValue.II, iiValue.IINODE)

                Case GetType(RndvEnIc)
                    Dim icValue = CType(lOriginalEntity, RndvEnIc)
                    Return GetEnquiry(icValue.EN).GetInfoCard(icValue.IC, icValue.ICNODE)


                Case GetType(RndvUs)
                    Dim icValue = CType(lOriginalEntity, RndvUs)
                    ' Users and contacts are resolved by id and reuse wrappers from their own
                    ' caches.
                    Return GetUser(icValue.US)

                Case GetType(RndvContact)
                    Dim icValue = CType(lOriginalEntity, RndvContact)
                    Return GetContact(icValue.CONTACT)

                Case GetType(RndvCy)
                    Dim value = CType(lOriginalEntity, RndvCy)
                    Return GetChartType(value.CY, value.VERSION)

                Case GetType(RndvSchEv)
                    Dim value = CType(lOriginalEntity, RndvSchEv)
                    ' Scheduler events are rebuilt on each call, so the info cards and fields
                    ' reached through an event below come from a fresh event wrapper each time.
                    Return GetSchedulerEvent(value.EV)
                Case GetType(RndvSchEvIc)
                    Dim icValue = CType(lOriginalEntity, RndvSchEvIc)
                    Return GetSchedulerEvent(icValue.EV).GetInfoCard(icValue.IC, icValue.ICNODE)
                Case GetType(RndvSchEvIi)
                    Dim iiValue = CType(lOriginalEntity, RndvSchEvIi)
                    Return GetSchedulerEvent(iiValue.EV).GetInfoCard(iiValue.IC, iiValue.ICNODE).GetInfoField(iiValue.II, iiValue.IINODE)
                Case GetType(RndvWf)
                    Dim icValue = CType(lOriginalEntity, RndvWf)
                    Return GetWorkflow(icValue.WF)
                Case GetType(RndvWfIc)
                    Dim icValue = CType(lOriginalEntity, RndvWfIc)
                    Return GetWorkflow(icValue.WF).GetInfoCard(icValue.IC, icValue.ICNODE)
                Case GetType(RndvWfIi)
                    Dim icValue = CType(lOriginalEntity, RndvWfIi)
                    Return GetWorkflow(icValue.WF).GetInfoCard(icValue.IC, icValue.ICNODE).GetInfoField(icValue.II, icValue.IINODE)
                Case GetType(RndvSch)
                    Dim icValue = CType(lOriginalEntity, RndvSch)
                    ' Schedulers are looked up by SCH and, like events, are not kept in a wrapper
                    ' cache.
                    Return GetScheduler(icValue.SCH)
                Case GetType(RndvPl)
                    Dim icValue = CType(lOriginalEntity, RndvPl)
                    ' Plate header records resolve to the same cached plate wrapper as plate info
                    ' cards and fields.
                    Return GetPlate(icValue.PL)
                Case GetType(RndvEt)
                    Dim lTemplate = CType(lOriginalEntity, RndvEt)
                    Return GetEventTemplate(lTemplate.ET, lTemplate.VERSION)
                Case GetType(RndvScht)
                    Dim lTemplate = CType(lOriginalEntity, RndvScht)
                    ' Scheduler templates are versioned and come back as a new wrapper on each
                    ' call.
                    Return GetSchedulerTemplate(lTemplate.SCHT, lTemplate.VERSION)
                Case GetType(RndvFr)
                    Dim lFrame = CType(lOriginalEntity, RndvFr)
                    ' Frames pass id, FR_VERSION and CONTEXT to the DTO lookup, so all three must
                    ' match a stored frame.
                    Return GetFrame(lFrame.FR, lFrame.FR_VERSION, lFrame.CONTEXT)
            End Select
            ' Reached only when no Case matched, since every Case returns. The translated
            ' "CustomizationType" text is formatted with the unmatched type's Name, which is the
            ' short name without its namespace.
            Throw New BusinessException(String.Format(GetTranslatedException("CustomizationType"), lEntityType.Name))
        End Function

        ''' <summary>
        ''' Equipment is versioned. The DTO comes from the cache by id and version, and the wrapper
        ''' is reused from CustomisationEquipmentCache.
        ''' </summary>
        Private Function GetEquipment(aEquipmentId As Decimal, aEquipmentVersion As Decimal) As IEquipment
            Dim lEquipmentFull = Session.Cache.GetOrAddEquipmentFullDTO(aEquipmentId, aEquipmentVersion, BusinessObjectFactory)
            If lEquipmentFull Is Nothing Then
                Throw New BusinessException(GetTranslatedException("EquipmentNotFound"))
            End If
            Dim equip As IEquipment = Nothing
            ' The object cache is keyed by id and version, as the record lookup is, for example id
            ' 10 and version 2 give "10,2". Each version of an equipment has its own object.
            Dim lKey As String = String.Format("{0},{1}", aEquipmentId, aEquipmentVersion)
            ' On a miss, TryGetValue leaves equip as Nothing, which selects the build branch
            ' below.
            Session.Cache.CustomisationEquipmentCache.TryGetValue(lKey, equip)
            If equip Is Nothing Then
                equip = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IEquipment)(lEquipmentFull)
                ' The new wrapper is stored before returning, so a later call with the same id and
                ' version takes the Else branch and gets this same object.
                Session.Cache.CustomisationEquipmentCache.Add(lKey, equip)
            Else
                ' A reused wrapper has its API instance set again from the current factory. A new
                ' one gets it from GetCustomizationObject after this returns.
                equip.SetAPIInstance(Session.CustomizationObjectFactory.API)
            End If
            Return equip
        End Function

        ''' <summary>
        ''' Workspace wrappers are built from BusinessObjectFactory.Workspaces.GetFull on every
        ''' call, without Session.Cache and without a Nothing check, so whatever GetFull returns
        ''' goes straight to GetInstance.
        ''' </summary>
        Private Function GetWorkspace(aWp As Decimal) As ICustomizationObjectWithLifeCycle
            Dim lspFull = BusinessObjectFactory.Workspaces.GetFull(aWp)
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IWorkspace)(lspFull)
        End Function

        ''' <summary>
        ''' Specification header DTOs are fetched with the Belmebex sub-factory rather than with the
        ''' factory itself.
        ''' </summary>
        Private Function GetSpecification(aSp As Decimal, aSpVersion As Decimal) As ISpecification
            Dim lspDtoHeaderFull = Session.Cache.GetOrAddSpecHeaderDTO(aSp, aSpVersion, BusinessObjectFactory.Belmebex)
            If lspDtoHeaderFull Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SpecificationNotFound"))
            End If
            Dim lspCached As ISpecification = Nothing
            ' The wrapper key joins id and version with an underscore; for example, specification
            ' 7 version 3 gives "7_3". This dictionary is separate from the equipment and document
            ' ones, which use a comma.
            Dim lKey As String = aSp.ToString() & "_" & aSpVersion.ToString()
            Session.Cache.CustomisationSpecification.TryGetValue(lKey, lspCached)
            If lspCached Is Nothing Then
                lspCached = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of ISpecification)(lspDtoHeaderFull)
                Session.Cache.CustomisationSpecification.Add(lKey, lspCached)
            End If
            ' Unlike most loaders here, the API is set on both new and reused wrappers, taken
            ' through BusinessObjectFactory.GenericFactorySession. GetCustomizationObject then
            ' sets it again from Session.
            lspCached.SetAPIInstance(BusinessObjectFactory.GenericFactorySession.CustomizationObjectFactory.API)
            Return lspCached
        End Function

        Private Function GetEnquiry(aEn As Decimal) As IEnquiry
            ' Enquiry header DTOs come through the SCC sub-factory.
            Dim lenDTO = Session.Cache.GetOrAddEnquiryHeaderDTO(aEn, BusinessObjectFactory.SCC)
            If lenDTO Is Nothing Then
                Throw New BusinessException(GetTranslatedException("EnquiryNotFound"))
            End If
            Dim lEnquiry As IEnquiry = Nothing
            ' Enquiries are not versioned, so the wrapper dictionary is keyed by the decimal id
            ' itself rather than by a built string.
            Session.Cache.CustomisationEnquiry.TryGetValue(aEn, lEnquiry)

            If lEnquiry Is Nothing Then
                lEnquiry = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IEnquiry)(lenDTO)
                Session.Cache.CustomisationEnquiry.Add(aEn, lEnquiry)
            End If
            ' As with specifications, the API is set on both the new and the reused path.
            lEnquiry.SetAPIInstance(BusinessObjectFactory.GenericFactorySession.CustomizationObjectFactory.API)
            Return lEnquiry
        End Function



        ''' <summary>
        ''' Charts, worksheets, plates, workflows and requests share one shape. Each loads a full
        ''' DTO by id, with the third argument passed as Nothing, raises a translated error when
        ''' none is found, and reuses a wrapper from a per-kind dictionary keyed by id.
        ''' </summary>
        Private Function GetChart(aChartId As Decimal) As IChart
            Dim lChartFull = Session.Cache.GetOrAddChartFullDTO(aChartId, BusinessObjectFactory, Nothing)
            If lChartFull Is Nothing Then
                Throw New BusinessException(GetTranslatedException("ChartNotFound"))
            End If
            Dim lChart As IChart = Nothing
            Session.Cache.CustomisationChartCache.TryGetValue(aChartId, lChart)
            If lChart Is Nothing Then
                lChart = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IChart)(lChartFull)
                Session.Cache.CustomisationChartCache.Add(aChartId, lChart)
            Else
                lChart.SetAPIInstance(Session.CustomizationObjectFactory.API)
            End If
            Return lChart
        End Function

        ''' <summary>
        ''' Worksheet wrappers are keyed by id in CustomisationWorkSheetCache, so every worksheet
        ''' info card and field lookup for one id starts from one wrapper.
        ''' </summary>
        Private Function GetWorksheet(aWorksheetId As Decimal) As IWorksheet
            Dim lWorksheetFull = Session.Cache.GetOrAddWorksheetFullDTO(aWorksheetId, BusinessObjectFactory, Nothing)
            If lWorksheetFull Is Nothing Then
                Throw New BusinessException(GetTranslatedException("WorksheetNotFound"))
            End If
            Dim lWorksheet As IWorksheet = Nothing
            Session.Cache.CustomisationWorkSheetCache.TryGetValue(aWorksheetId, lWorksheet)
            If lWorksheet Is Nothing Then
                lWorksheet = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IWorksheet)(lWorksheetFull)
                Session.Cache.CustomisationWorkSheetCache.Add(aWorksheetId, lWorksheet)
            Else
                lWorksheet.SetAPIInstance(Session.CustomizationObjectFactory.API)
            End If
            Return lWorksheet
        End Function

        ''' <summary>
        ''' Plate wrappers are keyed by id in CustomisationPlateCache, and a plate missing from the
        ''' DTO cache raises "PlateNotFound".
        ''' </summary>
        Private Function GetPlate(aPlateId As Decimal) As IPlate
            Dim lPlateFull = Session.Cache.GetOrAddPlateFullDTO(aPlateId, BusinessObjectFactory, Nothing)
            If lPlateFull Is Nothing Then
                Throw New BusinessException(GetTranslatedException("PlateNotFound"))
            End If
            Dim lPlate As IPlate = Nothing
            Session.Cache.CustomisationPlateCache.TryGetValue(aPlateId, lPlate)
            If lPlate Is Nothing Then
                lPlate = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IPlate)(lPlateFull)
                Session.Cache.CustomisationPlateCache.Add(aPlateId, lPlate)
            Else
                lPlate.SetAPIInstance(Session.CustomizationObjectFactory.API)
            End If
            Return lPlate
        End Function

        ''' <summary>
        ''' Scheduler templates are versioned and loaded by id plus version.
        ''' </summary>
        Private Function GetSchedulerTemplate(aSchedulerTemplateId As Decimal, aSchedulerTemplateVersion As Decimal) As ISchedulerTemplate
            Dim lSchedulerTemplateFull = Session.Cache.GetOrAddSchedulerTemplateFullDTO(aSchedulerTemplateId, aSchedulerTemplateVersion, BusinessObjectFactory)
            If lSchedulerTemplateFull Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SchedulerTemplateNotFound"))
            End If
            ' Not caching scheduler template currently.
            Dim lSchedulerTemplate As ISchedulerTemplate = Nothing
            ' The local was just set to Nothing, so this branch runs on every call and each call
            ' returns a new wrapper over the cached DTO.
            If lSchedulerTemplate Is Nothing Then
                lSchedulerTemplate = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of ISchedulerTemplate)(lSchedulerTemplateFull)
            End If
            Return lSchedulerTemplate
        End Function

        ''' <summary>
        ''' Frames are loaded by id, version and context together. "FrameNotFound" is raised when
        ''' that triple yields no DTO, and a new wrapper is built each time.
        ''' </summary>
        Private Function GetFrame(aFrameId As Decimal, aFrameVersion As Decimal, aContext As Decimal) As IFrame
            Dim lFrameFull = Session.Cache.GetOrAddFrameFullDTO(aFrameId, aFrameVersion, aContext, BusinessObjectFactory)
            If lFrameFull Is Nothing Then
                Throw New BusinessException(GetTranslatedException("FrameNotFound"))
            End If
            ' Not caching Frame currently.

            Dim lFrame As IFrame = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IFrame)(lFrameFull)

            Return lFrame
        End Function

        ''' <summary>
        ''' Workflow wrappers are keyed by id in CustomisationWorkflowCache; workflow info cards and
        ''' fields walk from this object.
        ''' </summary>
        Private Function GetWorkflow(aWorkflowId As Decimal) As IWorkflow
            Dim lWorkflowFullFull = Session.Cache.GetOrAddWorkflowFullDTO(aWorkflowId, BusinessObjectFactory, Nothing)
            If lWorkflowFullFull Is Nothing Then
                Throw New BusinessException(GetTranslatedException("WorkflowNotFound"))
            End If
            Dim lWorkflow As IWorkflow = Nothing
            Session.Cache.CustomisationWorkflowCache.TryGetValue(aWorkflowId, lWorkflow)
            If lWorkflow Is Nothing Then
                lWorkflow = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IWorkflow)(lWorkflowFullFull)
                Session.Cache.CustomisationWorkflowCache.Add(aWorkflowId, lWorkflow)
            Else
                lWorkflow.SetAPIInstance(Session.CustomizationObjectFactory.API)
            End If
            Return lWorkflow
        End Function

        ''' <summary>
        ''' Declared without an access modifier, so this loader is Public, unlike the others. When
        ''' called directly, a newly built wrapper gets no SetAPIInstance call here; only the
        ''' GetCustomizationObject path adds that.
        ''' </summary>
        Function GetRequest(aRequestId As Decimal) As IRequest
            Dim lRequestFull = Session.Cache.GetOrAddRequestFullDTO(aRequestId, BusinessObjectFactory, Nothing)
            If lRequestFull Is Nothing Then
                Throw New BusinessException(GetTranslatedException("RequestNotFound"))
            End If
            Dim lRequest As IRequest = Nothing
            Session.Cache.CustomisationRequest.TryGetValue(aRequestId, lRequest)
            If lRequest Is Nothing Then
                lRequest = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IRequest)(lRequestFull)
                Session.Cache.CustomisationRequest.Add(aRequestId, lRequest)
            Else
                lRequest.SetAPIInstance(Session.CustomizationObjectFactory.API)
            End If
            Return lRequest
        End Function

        ''' <summary>
        ''' Documents key both the DTO lookup and the wrapper by id and version; for example,
        ''' document 12 version 4 gives the wrapper key "12,4".
        ''' </summary>
        Private Function GetDocument(aDc As Decimal, aVersion As Decimal) As IDocument
            Dim lDocument = Session.Cache.GetOrAddDocumentDTO(aDc, aVersion, BusinessObjectFactory)
            If lDocument Is Nothing Then
                Throw New BusinessException(GetTranslatedException("DocumentNotFound"))
            End If
            Dim lCustDoc As IDocument = Nothing
            ' The key is built the same way here and in the Add below. The two must stay in step,
            ' or stored wrappers would never be found again.
            Session.Cache.CustomisationDocument.TryGetValue(String.Format("{0},{1}", aDc, aVersion), lCustDoc)
            If lCustDoc Is Nothing Then
                lCustDoc = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IDocument)(lDocument)
                Session.Cache.CustomisationDocument.Add(String.Format("{0},{1}", aDc, aVersion), lCustDoc)
            Else
                lCustDoc.SetAPIInstance(Session.CustomizationObjectFactory.API)
            End If
            Return lCustDoc
        End Function

        ''' <summary>
        ''' Samples are loaded from the header DTO cache, whatever the local's name says, and their
        ''' wrapper is keyed by sample id alone. Every sample child record starts here: info cards,
        ''' info fields, parameter groups, parameters and methods. So all of them for one sample
        ''' share a single ISample wrapper.
        ''' </summary>
        Private Function GetSample(aSampleId As Decimal) As ISample
            Dim lsampleFullDTO = Session.Cache.GetOrAddSampleHeaderDTO(aSampleId, BusinessObjectFactory)
            If lsampleFullDTO Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SampleNotFound"))
            End If
            Dim lcacheSample As ISample = Nothing
            Session.Cache.CustomisationSample.TryGetValue(aSampleId, lcacheSample)

            If lcacheSample Is Nothing Then
                lcacheSample = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of ISample)(lsampleFullDTO)
                Session.Cache.CustomisationSample.Add(aSampleId, lcacheSample)
            Else
                lcacheSample.SetAPIInstance(Session.CustomizationObjectFactory.API)
            End If
            Return lcacheSample
        End Function

        ''' <summary>
        ''' Sample types are versioned and, like request types, not kept in a wrapper cache.
        ''' </summary>
        Private Function GetSampleType(aSampleTypeId As Decimal, aSampleTypeVersion As Decimal) As ISampleType
            Dim lSampleTypeHeaderDTO = Session.Cache.GetOrAddSampleTypeFullDTO(aSampleTypeId, aSampleTypeVersion, BusinessObjectFactory)
            If lSampleTypeHeaderDTO Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SampleTypeNotFound"))
            End If
            ' Not caching sample type currently.
            Dim lStInstance As ISampleType = Nothing
            ' lStInstance is always Nothing at this point, so a new wrapper is built on each call.
            If lStInstance Is Nothing Then
                lStInstance = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of ISampleType)(lSampleTypeHeaderDTO)
            End If
            Return lStInstance
        End Function

        ''' <summary>
        ''' Request types mirror sample types: a versioned DTO lookup and a new wrapper on each
        ''' call.
        ''' </summary>
        Private Function GetRequestType(aRequestTypeId As Decimal, aRequestTypeVersion As Decimal) As IRequestType
            Dim lRequestTypeHeaderDTO = Session.Cache.GetOrAddRequestTypeFullDTO(aRequestTypeId, aRequestTypeVersion, BusinessObjectFactory)
            If lRequestTypeHeaderDTO Is Nothing Then
                Throw New BusinessException(GetTranslatedException("RequestTypeNotFound"))
            End If
            ' Not caching request type currently.
            Dim lStInstance As IRequestType = Nothing
            If lStInstance Is Nothing Then
                lStInstance = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IRequestType)(lRequestTypeHeaderDTO)
            End If
            Return lStInstance
        End Function

        ''' <summary>
        ''' The definition, profile and type loaders from here on cache only DTOs. Each call wraps
        ''' the cached DTO in a new customization object.
        ''' </summary>
        Private Function GetInfoFieldDefinition(aInfoFieldDefinitionId As Decimal, aInfoFieldDefinitionVersion As Decimal) As IInfoFieldDefinition
            Dim lInfoFieldD = Session.Cache.GetOrAddInfoFieldDefinition(aInfoFieldDefinitionId, aInfoFieldDefinitionVersion, BusinessObjectFactory)
            If lInfoFieldD Is Nothing Then
                Throw New BusinessException(GetTranslatedException("InfoFieldDefNotFound"))
            End If
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IInfoFieldDefinition)(lInfoFieldD)
        End Function

        Private Function GetInfoPofile(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal) As RnD.Model.IInfoProfile
            Dim lInfoP = Session.Cache.GetOrAddInfoProfile(aInfoProfileId, aInfoProfileVersion, BusinessObjectFactory)
            If lInfoP Is Nothing Then
                Throw New BusinessException(GetTranslatedException("InfoProfileNotFound"))
            End If
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of RnD.Model.IInfoProfile)(lInfoP)
        End Function

        ''' <summary>
        ''' Method definitions are loaded by id and version, and "MethodDefinitionNotFound" is
        ''' raised when no DTO comes back.
        ''' </summary>
        Private Function GetMethodDefinition(aMethodDefinitionId As Decimal, aMethodDefinitionVersion As Decimal) As RnD.Model.IMethodDefinition
            Dim lMdDTO = Session.Cache.GetOrAddMethodDefinition(aMethodDefinitionId, aMethodDefinitionVersion, BusinessObjectFactory)
            If lMdDTO Is Nothing Then
                Throw New BusinessException(GetTranslatedException("MethodDefinitionNotFound"))
            End If
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of RnD.Model.IMethodDefinition)(lMdDTO)
        End Function

        Private Function GetParameterDefinition(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As RnD.Model.IParameterDefinition
            Dim lMdDTO = Session.Cache.GetOrAddParameterDefinition(aParameterDefinitionId, aParameterDefinitionVersion, BusinessObjectFactory)
            If lMdDTO Is Nothing Then
                Throw New BusinessException(GetTranslatedException("ParameterDefinitionNotFound"))
            End If
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of RnD.Model.IParameterDefinition)(lMdDTO)
        End Function

        Private Function GetParameterProfile(aParameterProfileId As Decimal, aParameterProfileVersion As Decimal, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String) As IParameterProfile
            Dim profile = Session.Cache.GetOrAddParameterProfile(aParameterProfileId, aParameterProfileVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5, BusinessObjectFactory)
            If profile Is Nothing Then
                ' The translated text receives version, context and the five keys as placeholders
                ' 0 to 6, in that order; the profile id is not among the arguments.
                Throw New BusinessException(String.Format(GetTranslatedException("ParameterProfileNotFound"), aParameterProfileVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5))
            End If
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IParameterProfile)(profile)
        End Function

        Private Function GetAttributeDefinition(aAttributeDefinitionId As Decimal, aAttributeDefinitionVersion As Decimal) As IAttributeDefinition
            Dim lMdDTO = Session.Cache.GetOrAddAttributeDTO(aAttributeDefinitionId, aAttributeDefinitionVersion, BusinessObjectFactory)
            If lMdDTO Is Nothing Then
                Throw New BusinessException(GetTranslatedException("AttributeDefinitionNotFound"))
            End If
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IAttributeDefinition)(lMdDTO)
        End Function

        ''' <summary>
        ''' Worksheet types and plate types are versioned header DTOs, wrapped anew on each call.
        ''' </summary>
        Private Function GetWorksheetType(aWorksheetTypeId As Decimal, aWorksheetTypeVersion As Decimal) As IWorksheetType
            Dim lWtHeader = Session.Cache.GetOrAddWorksheetTypeDTO(aWorksheetTypeId, aWorksheetTypeVersion, BusinessObjectFactory)
            If lWtHeader Is Nothing Then
                Throw New BusinessException(GetTranslatedException("WorkSheetTypeNotFound"))
            End If
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IWorksheetType)(lWtHeader)
        End Function

        Private Function GetPlateType(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal) As IPlateType
            Dim lPtHeader = Session.Cache.GetOrAddPlateTypeDTO(aPlateTypeId, aPlateTypeVersion, BusinessObjectFactory)
            If lPtHeader Is Nothing Then
                Throw New BusinessException(GetTranslatedException("PlateTypeNotFound"))
            End If
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IPlateType)(lPtHeader)
        End Function

        ''' <summary>
        ''' Users and contacts follow the id-keyed wrapper cache pattern, with the API set again
        ''' only on reused wrappers.
        ''' </summary>
        Private Function GetUser(aUserId As Decimal) As IUser
            Dim lUser = Session.Cache.GetOrAddUserFullDTO(aUserId, BusinessObjectFactory)
            If lUser Is Nothing Then
                Throw New BusinessException(GetTranslatedException("UserNotFound"))
            End If
            Dim lResult As IUser = Nothing
            Session.Cache.CustomisationUser.TryGetValue(aUserId, lResult)
            If lResult Is Nothing Then
                lResult = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IUser)(lUser)
                Session.Cache.CustomisationUser.Add(aUserId, lResult)
            Else
                lResult.SetAPIInstance(Session.CustomizationObjectFactory.API)
            End If
            Return lResult
        End Function

        Private Function GetContact(aContactId As Decimal) As IContact
            Dim lContact = Session.Cache.GetOrAddContactFullDTO(aContactId, BusinessObjectFactory)
            If lContact Is Nothing Then
                Throw New BusinessException(GetTranslatedException("ContactNotFound"))
            End If
            Dim lResult As IContact = Nothing
            Session.Cache.CustomisationContact.TryGetValue(aContactId, lResult)
            If lResult Is Nothing Then
                lResult = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IContact)(lContact)
                Session.Cache.CustomisationContact.Add(aContactId, lResult)
            Else
                lResult.SetAPIInstance(Session.CustomizationObjectFactory.API)
            End If
            Return lResult
        End Function

        ''' <summary>
        ''' Chart types are looked up by the id passed as aChartId plus a version, with no wrapper
        ''' cache.
        ''' </summary>
        Private Function GetChartType(aChartId As Decimal, aChartVersion As Decimal) As IChartType
            Dim lCy = Session.Cache.GetOrAddChartTypeDTO(aChartId, aChartVersion, BusinessObjectFactory)
            If lCy Is Nothing Then
                Throw New BusinessException(GetTranslatedException("ChartTypeNotFound"))
            End If
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IChartType)(lCy)
        End Function

        ''' <summary>
        ''' Scheduler events and schedulers are built anew on each call, so two lookups of the same
        ''' id return distinct objects.
        ''' </summary>
        Private Function GetSchedulerEvent(aEventId As Decimal) As ISchedulerEvent
            Dim lEvent = Session.Cache.GetOrAddSchedulerEventDTO(aEventId, BusinessObjectFactory)
            If lEvent Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SchedulerEventNotFound"))
            End If
            ' not caching events here.
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of ISchedulerEvent)(lEvent)
        End Function

        Private Function GetScheduler(aSchedulerId As Decimal) As IScheduler
            Dim lScheduler = Session.Cache.GetOrAddSchedulerDTO(aSchedulerId, BusinessObjectFactory)
            If lScheduler Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SchedulerNotFound"))
            End If
            ' not caching scheduler here.
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IScheduler)(lScheduler)
        End Function

        ''' <summary>
        ''' Event templates are versioned and also get a new wrapper on each call.
        ''' </summary>
        Private Function GetEventTemplate(aEventTemplateId As Decimal, aEventTemplateVersion As Decimal) As IEventTemplate
            Dim eventTemplate = Session.Cache.GetOrAddEventTemplateDTO(aEventTemplateId, aEventTemplateVersion, BusinessObjectFactory)
            If eventTemplate Is Nothing Then
                Throw New BusinessException(GetTranslatedException("EventTemplateNotFound"))
            End If
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IEventTemplate)(eventTemplate)
        End Function

        ''' <summary>
        ''' Backing field for the BusinessObjectFactory property. Declared with Dim at class level,
        ''' it is a private instance field, so each helper has its own factory.
        ''' </summary>
        Dim _mBusinessObjectFactory As BusinessObjectFactory = Nothing


        ''' <summary>
        ''' Built from Session on first read and reused afterwards, so every loader and cache call
        ''' made by this helper works with the same factory instance.
        ''' </summary>
        Private ReadOnly Property BusinessObjectFactory As BusinessObjectFactory
            Get
                If _mBusinessObjectFactory Is Nothing Then
                    _mBusinessObjectFactory = New BusinessObjectFactory(Session)
                End If
                Return _mBusinessObjectFactory
            End Get
        End Property

    End Class

End Namespace
