' Converts business-layer data-transfer objects into model wrapper objects, with one shared
' function per kind of object. Most functions follow one pattern. A Nothing input yields a new
' empty collection. Otherwise a LINQ query builds one model object per DTO, passing along the IAPI
' instance and, for child objects, a parent or an info field, and ToList runs every constructor
' before the function returns. The class holds no state, so calls are independent and may come in
' any order. SetValueList runs the other way and builds DTOs from model items, and
' GetComponentLabelOptions calls GetDataLanguage to convert its nested language.
Imports System.Collections.Generic
Imports System.CodeDom
Imports RnD.Model.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.Belmebex
Imports RnD.Common.Model
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces

Namespace Utilities

    ''' <summary>
    ''' Every member is Shared, so the class is used without an instance, and Friend keeps it inside
    ''' this assembly.
    ''' </summary>
    Friend Class WrapperConverter

#Region "Functional Migration (Milestone 5)"

        ''' <summary>
        ''' Returning an empty list for Nothing lets callers enumerate the result without a null
        ''' check. Because of ToList, enumerating the result twice does not construct new Request
        ''' objects. GetRequests below does the same conversion but takes a List and exposes the
        ''' interface type.
        ''' </summary>
        Friend Shared Function GetRequest(aRequestFullDTOs As IEnumerable(Of RequestFullDTO), api As API.IAPI) As IEnumerable(Of Model.Request)
            If aRequestFullDTOs Is Nothing Then
                Return New List(Of Model.Request)
            End If
            Return (From xRequestFullDTO As RequestFullDTO In aRequestFullDTOs
                    Select New Model.Request(xRequestFullDTO, api)).ToList()
        End Function
        ''' <summary>
        ''' Both branches return a List of the concrete Model.WorkspaceObject. The declared
        ''' IReadOnlyCollection(Of Model.IWorkspaceObject) accepts it because that interface is
        ''' covariant in its element type.
        ''' </summary>
        Friend Shared Function GetWorkspaceObjects(aWorkspaceObjectDtos As IEnumerable(Of RnD.BusinessLayer.Interfaces.WorkspaceObjectDTO), aApi As API.IAPI) As IReadOnlyCollection(Of Model.IWorkspaceObject)
            If aWorkspaceObjectDtos Is Nothing Then
                Return New List(Of Model.WorkspaceObject)
            End If

            Dim lModelWorkspaceObjects = (From lWorkspace In aWorkspaceObjectDtos
                    Select New Model.WorkspaceObject(lWorkspace, aApi)).ToList()

            Return lModelWorkspaceObjects
        End Function
        ''' <summary>
        ''' There are two GetSamples overloads. This one accepts any sequence and returns concrete
        ''' Model.Sample items. A caller whose argument is statically a List(Of SampleFullDTO) binds
        ''' to the List overload below instead, which types its result as Model.ISample.
        ''' </summary>
        Friend Shared Function GetSamples(aSampleFullDTOs As IEnumerable(Of SampleFullDTO), api As API.IAPI) As IEnumerable(Of Model.Sample)
            If aSampleFullDTOs Is Nothing Then
                Return New List(Of Model.Sample)
            End If
            Return (From xSampleFullDTO In aSampleFullDTOs
                    Select New Model.Sample(xSampleFullDTO, api)).ToList()
        End Function
        ''' <summary>
        ''' Every material built in one call receives the same aParentInstance reference, so all of
        ''' them share one parent. The constructor takes the DTO, then the api, then the parent. The
        ''' parameter, price and calculated-parameter converters below repeat this argument order
        ''' and also take an IFormulationMaterial as parent.
        ''' </summary>
        Friend Shared Function GetFormulationMaterials(aMaterialDTOs As IEnumerable(Of RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO), aParentInstance As RnD.Model.FWB.IFormulationMaterial, aApi As API.IAPI) As IEnumerable(Of Model.FWB.IFormulationMaterial)
            If aMaterialDTOs Is Nothing Then
                Return New List(Of Model.FWB.IFormulationMaterial)
            End If
            Return (From lMat In aMaterialDTOs
                    Select New Model.FWB.FormulationMaterial(lMat, aApi, aParentInstance)).ToList()
        End Function
        ''' <summary>
        ''' The parent here is the owning formulation material, not a parameter, so the parameters
        ''' of one material are built with that material passed in.
        ''' </summary>
        Friend Shared Function GetFormulationParameters(aParameterDTOs As IEnumerable(Of RnD.BusinessLayer.Interfaces.FWB.Model.FormulationParameterDTO), aParentInstance As RnD.Model.FWB.IFormulationMaterial, aApi As API.IAPI) As IEnumerable(Of Model.FWB.IFormulationParameter)
            If aParameterDTOs Is Nothing Then
                Return New List(Of Model.FWB.IFormulationParameter)
            End If
            Return (From lParam In aParameterDTOs
                    Select New Model.FWB.FormulationParameter(lParam, aApi, aParentInstance)).ToList()
        End Function
        Friend Shared Function GetFormulationPrices(aPriceDTOs As IEnumerable(Of FormulationPriceDTO), aParentInstance As RnD.Model.FWB.IFormulationMaterial, aApi As API.IAPI) As IEnumerable(Of Model.FWB.IFormulationPrice)
            If aPriceDTOs Is Nothing Then
                Return New List(Of Model.FWB.IFormulationPrice)
            End If
            Return (From lPrice In aPriceDTOs
                    Select New Model.FWB.FormulationPrice(lPrice, aApi, aParentInstance)).ToList()
        End Function
        ''' <summary>
        ''' As with prices and parameters, a Nothing list of calculated parameters gives an empty
        ''' list typed on the interface, so both branches share one element type.
        ''' </summary>
        Friend Shared Function GetFormulationCalculatedParameters(aCalcParameterDTOs As IEnumerable(Of FormulationCalculatedParameterDTO), aParentInstance As RnD.Model.FWB.IFormulationMaterial, aApi As API.IAPI) As IEnumerable(Of Model.FWB.IFormulationCalculatedParameter)
            If aCalcParameterDTOs Is Nothing Then
                Return New List(Of Model.FWB.IFormulationCalculatedParameter)
            End If
            Return (From lCalcParam In aCalcParameterDTOs
                    Select New Model.FWB.FormulationCalculatedParameter(lCalcParam, aApi, aParentInstance)).ToList()
        End Function
        ''' <summary>
        ''' The caller chooses the three type arguments, and they pass unchanged to Model.InfoCard.
        ''' Their constraints here must be at least as strict as the ones Model.InfoCard declares,
        ''' or the New expression will not compile. Every card receives the same
        ''' customization-object parent.
        ''' </summary>
        Friend Shared Function GetInfoCards(Of TInfoCardEntityType As {Class, IEntity, IInfoCardEntity, IHasLanguageEntity}, TInfoCardAttributeType As {Class, IEntity, IHasLanguageEntity}, TInfoFieldType As {Class, IEntity, IInfoFieldEntity, IHasLanguageEntity})(aInfoCardFullDTOs As IEnumerable(Of InfoCardFullDTO), api As API.IAPI, aParentInstance As Model.IStandardCustomizationObject) As IEnumerable(Of Model.InfoCard(Of TInfoCardEntityType, TInfoCardAttributeType, TInfoFieldType))
            If aInfoCardFullDTOs Is Nothing Then
                Return New List(Of Model.InfoCard(Of TInfoCardEntityType, TInfoCardAttributeType, TInfoFieldType))
            End If
            Return (From xInfoCard In aInfoCardFullDTOs
                    Select New Model.InfoCard(Of TInfoCardEntityType, TInfoCardAttributeType, TInfoFieldType)(xInfoCard, api, aParentInstance)).ToList()
        End Function
        ''' <summary>
        ''' Only a List is accepted, so a caller holding an array or a query must materialise it
        ''' first. The empty branch returns a list of Model.Worksheet while the declared type is
        ''' IEnumerable(Of Model.IWorksheet). IEnumerable's covariance makes both branches convert.
        ''' </summary>
        Friend Shared Function GetWorksheets(aWorksheetFullDTOs As List(Of WorksheetFullDTO), api As API.IAPI) As IEnumerable(Of Model.IWorksheet)
            If aWorksheetFullDTOs Is Nothing Then
                Return New List(Of Model.Worksheet)
            End If
            Return (From aWorksheetFullDTO In aWorksheetFullDTOs
                    Select New Model.Worksheet(aWorksheetFullDTO, api)).ToList()
        End Function
        ''' <summary>
        ''' Worksheet types are built from header DTOs, and each one receives only the DTO and the
        ''' api.
        ''' </summary>
        Friend Shared Function GetWorksheetTypes(aWorksheetTypeHeaderDTOs As List(Of RnD.BusinessLayer.Interfaces.Model.WorksheetTypeHeaderDTO), api As API.IAPI) As IEnumerable(Of Model.IWorksheetType)
            If aWorksheetTypeHeaderDTOs Is Nothing Then
                Return New List(Of Model.WorksheetType)
            End If
            Return (From lWorksheetTypeHeaderDTO In aWorksheetTypeHeaderDTOs
                    Select New Model.WorksheetType(lWorksheetTypeHeaderDTO, api)).ToList()
        End Function
        Friend Shared Function GetRequestTypes(aRequestTemplateFullDTOs As List(Of RequestTemplateFullDTO), api As API.IAPI) As IEnumerable(Of Model.IRequestType)
            If aRequestTemplateFullDTOs Is Nothing Then
                Return New List(Of Model.RequestType)
            End If
            Return (From lRequestTypeFullDTO In aRequestTemplateFullDTOs
                    Select New Model.RequestType(lRequestTypeFullDTO, api)).ToList()
        End Function
        ''' <summary>
        ''' This converts the same way as GetRequest, but it binds to List input and exposes its
        ''' items only as Model.IRequest.
        ''' </summary>
        Friend Shared Function GetRequests(aRequestFullDTOs As List(Of RequestFullDTO), api As API.IAPI) As IEnumerable(Of Model.IRequest)
            If aRequestFullDTOs Is Nothing Then
                Return New List(Of Model.Request)
            End If
            Return (From aRequestFullDTO In aRequestFullDTOs
                    Select New Model.Request(aRequestFullDTO, api)).ToList()
        End Function
        ''' <summary>
        ''' A List(Of SampleFullDTO) argument selects this overload over the IEnumerable one,
        ''' because List is the more specific parameter type.
        ''' </summary>
        Friend Shared Function GetSamples(aSampleFullDTOs As List(Of SampleFullDTO), api As API.IAPI) As IEnumerable(Of Model.ISample)
            If aSampleFullDTOs Is Nothing Then
                Return New List(Of Model.Sample)
            End If
            Return (From aSampleFullDTO In aSampleFullDTOs
                    Select New Model.Sample(aSampleFullDTO, api)).ToList()
        End Function
        Friend Shared Function GetPlates(aPlateFullDTOs As List(Of PlateFullDTO), api As API.IAPI) As IEnumerable(Of Model.IPlate)
            If aPlateFullDTOs Is Nothing Then
                Return New List(Of Model.Plate)
            End If
            Return (From aPlateFullDTO In aPlateFullDTOs
                    Select New Model.Plate(aPlateFullDTO, api)).ToList()
        End Function
        ''' <summary>
        ''' Plate types, like worksheet types, come from header DTOs rather than full DTOs.
        ''' </summary>
        Friend Shared Function GetPlateTypes(aPlateTypeHeaderDTOs As List(Of PlateTypeHeaderDTO), api As API.IAPI) As IEnumerable(Of Model.IPlateType)
            If aPlateTypeHeaderDTOs Is Nothing Then
                Return New List(Of Model.PlateType)
            End If
            Return (From lPlateTypeHeaderDTO In aPlateTypeHeaderDTOs
                    Select New Model.PlateType(lPlateTypeHeaderDTO, api)).ToList()
        End Function
        ''' <summary>
        ''' The range variable lLayoutDetailDTOs holds a single LayoutDetailDTO per iteration,
        ''' despite its plural name.
        ''' </summary>
        Friend Shared Function GetLayouts(aLayoutDetailDTOs As List(Of LayoutDetailDTO), api As API.IAPI) As IEnumerable(Of Model.ILayout)
            If aLayoutDetailDTOs Is Nothing Then
                Return New List(Of Model.Layout)
            End If
            Return (From lLayoutDetailDTOs In aLayoutDetailDTOs
                    Select New Model.Layout(lLayoutDetailDTOs, api)).ToList()
        End Function
        ''' <summary>
        ''' All documents from one call receive the same aParentInstance. Callers converting
        ''' documents for several owners therefore need one call per owner.
        ''' </summary>
        Friend Shared Function GetDocuments(aDocuments As IEnumerable(Of DocumentDTO), api As API.IAPI, aParentInstance As Model.IStandardCustomizationObject) As IEnumerable(Of Model.Document)
            If aDocuments Is Nothing Then
                Return New List(Of Model.Document)
            End If
            Return (From aDocument In aDocuments
                    Select New Model.Document(aDocument, api, aParentInstance)).ToList()
        End Function
        ''' <summary>
        ''' The caller picks the field type argument, which flows into Model.InfoField. Its
        ''' constraints must cover those the InfoField class requires.
        ''' </summary>
        Friend Shared Function GetInfoFields(Of TInfoFieldType As {Class, IEntity, IInfoFieldEntity, IHasLanguageEntity})(aInfoFieldDTOs As IEnumerable(Of InfoFieldFullDTO), api As API.IAPI, aParentInstance As Model.IStandardCustomizationObject) As IEnumerable(Of Model.InfoField(Of TInfoFieldType))
            If aInfoFieldDTOs Is Nothing Then
                Return New List(Of Model.InfoField(Of TInfoFieldType))
            End If
            Return (From aInfoFieldDTO In aInfoFieldDTOs
                    Select New Model.InfoField(Of TInfoFieldType)(aInfoFieldDTO, api, aParentInstance)).ToList()
        End Function
        ''' <summary>
        ''' This is the generic attribute converter for customization objects. Attributes whose
        ''' parent is a specification component, parameter specification or BOM item use the
        ''' specialised converters below, because those attribute classes take that specific parent
        ''' type.
        ''' </summary>
        Friend Shared Function GetAttributes(Of TAttributeType As {Class, IEntity, IHasLanguageEntity})(aAttributes As IEnumerable(Of AttributeDTO), aApi As API.IAPI, aParentInstance As Model.IStandardCustomizationObject) As IEnumerable(Of Model.Attribute(Of TAttributeType))
            If aAttributes Is Nothing Then
                Return New List(Of Model.Attribute(Of TAttributeType))
            End If
            Return (From aAttributeDTO In aAttributes Select New Model.Attribute(Of TAttributeType)(aAttributeDTO, aApi, aParentInstance)).ToList()
        End Function
        ''' <summary>
        ''' The result is typed as Model.IAttribute, so callers can mix these with the other
        ''' attribute kinds. The empty branch's ComponentAttribute list converts through covariance.
        ''' </summary>
        Friend Shared Function GetComponentAttributes(aAttributes As IEnumerable(Of AttributeDTO), aApi As API.IAPI, aParentInstance As Model.ISpecificationComponent) As IEnumerable(Of Model.IAttribute)
            If aAttributes Is Nothing Then
                Return New List(Of Model.ComponentAttribute)
            End If
            Return (From aAttributeDTO In aAttributes Select New Model.ComponentAttribute(aAttributeDTO, aApi, aParentInstance)).ToList()
        End Function
        ''' <summary>
        ''' This has the same shape as the component converter, but the parent is an
        ''' IParameterSpecification.
        ''' </summary>
        Friend Shared Function GetParameterSpecAttributes(aAttributes As IEnumerable(Of AttributeDTO), aApi As API.IAPI, aParentInstance As Model.IParameterSpecification) As IEnumerable(Of Model.IAttribute)
            If aAttributes Is Nothing Then
                Return New List(Of Model.ParameterSpecAttribute)
            End If
            Return (From aAttributeDTO In aAttributes Select New Model.ParameterSpecAttribute(aAttributeDTO, aApi, aParentInstance)).ToList()
        End Function
        ''' <summary>
        ''' The parent type is qualified with Model.Belmebex, which pins the BOM item interface from
        ''' that namespace.
        ''' </summary>
        Friend Shared Function GetBomItemAttributes(aAttributes As IEnumerable(Of AttributeDTO), aApi As API.IAPI, aParentInstance As Model.Belmebex.ISpecificationBomItem) As IEnumerable(Of Model.IAttribute)
            If aAttributes Is Nothing Then
                Return New List(Of Model.BomItemAttribute)
            End If
            Return (From aAttributeDTO In aAttributes Select New Model.BomItemAttribute(aAttributeDTO, aApi, aParentInstance)).ToList()
        End Function
        ''' <summary>
        ''' The range variable is named aAttributeDTO, but it holds an AccessRightDTO. Each access
        ''' right is bound to the shared aParentInstance.
        ''' </summary>
        Friend Shared Function GetAccessRights(aAccessRights As IEnumerable(Of AccessRightDTO), aAPI As API.IAPI, aParentInstance As Model.IStandardCustomizationObject) As IEnumerable(Of Model.AccessRight)
            If aAccessRights Is Nothing Then
                Return New List(Of Model.AccessRight)
            End If
            Return (From aAttributeDTO In aAccessRights Select New Model.AccessRight(aAttributeDTO, aAPI, aParentInstance)).ToList()
        End Function
        ''' <summary>
        ''' Sheets, rows and cells each have a separate converter. This function itself converts
        ''' only the sheet level, and none of the three takes a parent argument.
        ''' </summary>
        Friend Shared Function GetSheets(aSheets As IEnumerable(Of WorkSheetDTO), aAPI As API.IAPI) As IEnumerable(Of Model.ISpreadWorkSheet)
            If aSheets Is Nothing Then
                Return New List(Of Model.SpreadWorkSheet)
            End If
            Return (From aInstance In aSheets
                    Select New Model.SpreadWorkSheet(aInstance, aAPI)).ToList()
        End Function
        Friend Shared Function GetSheetRows(aSheetRows As IEnumerable(Of SheetRowDTO), aAPI As API.IAPI) As IEnumerable(Of Model.ISheetRow)
            If aSheetRows Is Nothing Then
                Return New List(Of Model.SheetRow)
            End If
            Return (From aInstance In aSheetRows
                    Select New Model.SheetRow(aInstance, aAPI)).ToList()
        End Function
        ''' <summary>
        ''' Cells are built one per DTO in input order, and that order is kept in the resulting
        ''' list.
        ''' </summary>
        Friend Shared Function GetSheetCells(aSheetCells As IEnumerable(Of SheetCellDTO), aAPI As API.IAPI) As IEnumerable(Of Model.ISheetCell)
            If aSheetCells Is Nothing Then
                Return New List(Of Model.SheetCell)
            End If
            Return (From aInstance In aSheetCells
                    Select New Model.SheetCell(aInstance, aAPI)).ToList()
        End Function
        ''' <summary>
        ''' ICollection(Of T) is not covariant, so both branches must produce a List of exactly
        ''' Model.Parameter. The returned list is also mutable, so callers can add to or remove from
        ''' it.
        ''' </summary>
        Friend Shared Function GetParameters(aParameterFullDtos As IEnumerable(Of ParameterFullDTO), api As API.IAPI) As ICollection(Of Model.Parameter)
            If aParameterFullDtos Is Nothing Then
                Return New List(Of Model.Parameter)
            End If
            Return (From aParameterFull In aParameterFullDtos
                    Select New Model.Parameter(aParameterFull, api)).ToList()
        End Function
        ''' <summary>
        ''' The CType to Model.IPlateDetailsRow is needed here. ICollection(Of IPlateDetailsRow) is
        ''' invariant, so a List(Of PlateDetailsRow) could not be returned as that type. The cast
        ''' makes ToList produce a List(Of IPlateDetailsRow).
        ''' </summary>
        Friend Shared Function GetRows(aPlateDetailsRowDtos As IEnumerable(Of BusinessLayer.Interfaces.Model.PlateDetailsRowDTO), api As API.IAPI) As ICollection(Of Model.IPlateDetailsRow)
            If aPlateDetailsRowDtos Is Nothing Then
                Return New List(Of Model.IPlateDetailsRow)
            End If
            Return (From aPlateDetailsRowDto In aPlateDetailsRowDtos
                    Select CType(New Model.PlateDetailsRow(aPlateDetailsRowDto, api), Model.IPlateDetailsRow)).ToList()
        End Function
        ''' <summary>
        ''' Keys are copied unchanged, and each PlateWellDto value is wrapped in a Model.PlateWell.
        ''' </summary>
        Friend Shared Function GetCells(aPlateWellDtos As Dictionary(Of String, BusinessLayer.Interfaces.Model.PlateWellDto), api As API.IAPI) As Dictionary(Of String, Model.IPlateWell)
            If aPlateWellDtos Is Nothing Then
                Return New Dictionary(Of String, Model.IPlateWell)
            End If
            ' The new dictionary uses the default, case-sensitive string comparer, whatever
            ' comparer the source was built with. Lookups on the result therefore follow ordinal
            ' rules.
            Dim lDictionary As New Dictionary(Of String, Model.IPlateWell)
            For Each xKVP As KeyValuePair(Of String, BusinessLayer.Interfaces.Model.PlateWellDto) In aPlateWellDtos
                lDictionary.Add(xKVP.Key, New Model.PlateWell(xKVP.Value, api))
            Next
            Return lDictionary
        End Function
        ''' <summary>
        ''' The list is returned as IReadOnlyCollection, which does not invite callers to change it,
        ''' although the object is still a List underneath.
        ''' </summary>
        Friend Shared Function GetParameterGroups(aParameterGroupFullDtos As IEnumerable(Of ParameterGroupFullDTO), api As API.IAPI) As IReadOnlyCollection(Of Model.ParameterGroup)
            If aParameterGroupFullDtos Is Nothing Then
                Return New List(Of Model.ParameterGroup)
            End If
            Return (From aParameterGroupFullDto In aParameterGroupFullDtos
                    Select New Model.ParameterGroup(aParameterGroupFullDto, api)).ToList()
        End Function
        ''' <summary>
        ''' Like GetParameters, this returns an ICollection of the concrete Model.Method, so the
        ''' element type in both branches must match exactly.
        ''' </summary>
        Friend Shared Function GetMethods(aMethodFullDtos As IEnumerable(Of MethodFullDTO), api As API.IAPI) As ICollection(Of Model.Method)
            If aMethodFullDtos Is Nothing Then
                Return New List(Of Model.Method)
            End If
            Return (From aMethodFullDto In aMethodFullDtos
                    Select New Model.Method(aMethodFullDto, api)).ToList()
        End Function
        Friend Shared Function GetMethodCells(aMethodCellHeaderDtos As IEnumerable(Of MethodCellHeaderDTO), api As API.IAPI) As ICollection(Of Model.MethodCell)
            If aMethodCellHeaderDtos Is Nothing Then
                Return New List(Of Model.MethodCell)
            End If
            Return (From aMethodCellHeaderDTO In aMethodCellHeaderDtos
                    Select New Model.MethodCell(aMethodCellHeaderDTO, api)).ToList()
        End Function
        ''' <summary>
        ''' Each intervention DTO becomes a Model.EquipmentIntervention. The declared element type
        ''' is the concrete class, not an interface.
        ''' </summary>
        Friend Shared Function GetInterventions(aInterventionHeaderDtos As IEnumerable(Of InterventionDTO), api As API.IAPI) As ICollection(Of Model.EquipmentIntervention)
            If aInterventionHeaderDtos Is Nothing Then
                Return New List(Of Model.EquipmentIntervention)
            End If
            Return (From aInterventionHeaderDTO In aInterventionHeaderDtos
                    Select New Model.EquipmentIntervention(aInterventionHeaderDTO, api)).ToList()
        End Function
        ''' <summary>
        ''' Unlike the collection converters, a Nothing contact gives a new parameterless
        ''' Model.Contact rather than Nothing. Callers therefore always get an object, but they
        ''' cannot tell a missing contact from an empty one.
        ''' </summary>
        Friend Shared Function GetContact(aContact As ContactFullDTO, api As API.IAPI) As Model.IContact
            If aContact Is Nothing Then
                Return New Model.Contact
            End If
            Return New Model.Contact(aContact, api)
        End Function
        Friend Shared Function GetUsers(aUsers As IEnumerable(Of UserFullDTO), api As API.IAPI) As IReadOnlyCollection(Of Model.IUser)
            If aUsers Is Nothing Then
                Return New List(Of Model.User)
            End If
            Return (From aUser In aUsers
                    Select New Model.User(aUser, api)).ToList()
        End Function
        ''' <summary>
        ''' Only a List is accepted. The range variable aUser holds a UserProfileHeaderDTO, not a
        ''' user.
        ''' </summary>
        Friend Shared Function GetUserProfiles(aUserProfiles As List(Of UserProfileHeaderDTO), api As API.IAPI) As IReadOnlyCollection(Of Model.IUserProfile)
            If aUserProfiles Is Nothing Then
                Return New List(Of Model.UserProfile)
            End If
            Return (From aUser In aUserProfiles
                    Select New Model.UserProfile(aUser, api)).ToList()
        End Function
        ''' <summary>
        ''' Each SpecSetDTO becomes a Model.SpecSet. The result is a mutable ICollection of that
        ''' concrete type.
        ''' </summary>
        Friend Shared Function GetAllSpecs(aSpecSetDtos As IEnumerable(Of SpecSetDTO), api As API.IAPI) As ICollection(Of Model.SpecSet)
            If aSpecSetDtos Is Nothing Then
                Return New List(Of Model.SpecSet)
            End If
            Return (From aSpecSetDto In aSpecSetDtos
                    Select New Model.SpecSet(aSpecSetDto, api)).ToList()
        End Function
        ''' <summary>
        ''' Unlike the other converters, this one does not wrap items in model objects. The DTOs
        ''' themselves go into a ValueList(Of ValueListBaseDTO), which is returned as a sequence of
        ''' IValueListItem. A Nothing input gives an empty ValueList rather than a List.
        ''' </summary>
        Friend Shared Function GetValueList(aValueList As IEnumerable(Of ValueListBaseDTO)) As IEnumerable(Of IValueListItem)
            Dim lValueList As New ValueList(Of ValueListBaseDTO)
            If aValueList Is Nothing Then
                Return lValueList
            End If
            lValueList.AddRange(aValueList)
            Return lValueList
        End Function
        ''' <summary>
        ''' This is the reverse of GetValueList: each model item is turned into a new
        ''' ValueListBaseDTO. A Nothing input gives an empty ValueList.
        ''' </summary>
        Friend Shared Function SetValueList(aValueList As IEnumerable(Of IValueListItem)) As IEnumerable(Of ValueListBaseDTO)
            Dim lValueList As New ValueList(Of ValueListBaseDTO)
            If aValueList Is Nothing Then
                Return lValueList
            End If

            ' Only Sequence, LocalizedValues, Value_S and Value_F are carried over. Any other
            ' member of an IValueListItem is not written to the DTO, so a value added to the
            ' interface must also be added here to survive the round trip.
            lValueList.AddRange(aValueList.Select(Function(lValueListItem As IValueListItem) New ValueListBaseDTO With {.Sequence = lValueListItem.Sequence, .LocalizedValues = lValueListItem.LocalizedValues,
                                                  .Value_S = lValueListItem.Value_S, .Value_F = lValueListItem.Value_F}))
            Return lValueList
        End Function
        ''' <summary>
        ''' The DTO type is fully qualified with the Belmebex namespace. A Nothing input gives a
        ''' parameterless Model.Material, as GetContact does for contacts.
        ''' </summary>
        Friend Shared Function GetMaterial(aMaterialDTO As RnD.BusinessLayer.Interfaces.Belmebex.Model.MaterialDTO, api As API.IAPI) As Model.Material
            If aMaterialDTO Is Nothing Then
                Return New Model.Material
            End If
            Return New Model.Material(aMaterialDTO, api)
        End Function
        ''' <summary>
        ''' Specifications are tied to an info field rather than a parent object. The constructor
        ''' order is DTO, then info field, then api, which differs from the formulation converters
        ''' where the api comes before the parent.
        ''' </summary>
        Friend Shared Function GetParameterSpecifications(aParameterSpecificationDTOs As IEnumerable(Of BusinessLayer.Interfaces.Model.ParameterPPSGFullDTO), aInfoField As Model.IInfoField, aApi As API.IAPI) As IEnumerable(Of Model.IParameterSpecification)
            If aParameterSpecificationDTOs Is Nothing Then
                Return New List(Of Model.ParameterSpecification)
            End If
            Return (From aParameterSpecificationDTO In aParameterSpecificationDTOs
                    Select New Model.ParameterSpecification(aParameterSpecificationDTO, aInfoField, aApi)).ToList()
        End Function
        ''' <summary>
        ''' The same info field goes to every component built in one call. The empty branch uses the
        ''' Belmebex SpecificationComponent class, which converts to the interface through
        ''' covariance.
        ''' </summary>
        Friend Shared Function GetSpecificationComponents(aSpecificationComponentDTOs As IEnumerable(Of ComponentFullDTO), aInfoField As Model.IInfoField, aApi As API.IAPI) As IEnumerable(Of Model.ISpecificationComponent)
            If aSpecificationComponentDTOs Is Nothing Then
                Return New List(Of Model.Belmebex.SpecificationComponent)
            End If
            Return (From aSpecificationComponentDTO In aSpecificationComponentDTOs
                    Select New Model.Belmebex.SpecificationComponent(aSpecificationComponentDTO, aInfoField, aApi)).ToList()
        End Function
        ''' <summary>
        ''' BOM items take the same DTO, info field, api argument order as specification components.
        ''' </summary>
        Friend Shared Function GetBomItems(aBomItemDTOs As IEnumerable(Of BillOfMaterialItemFullDTO), aInfoField As Model.IInfoField, aApi As API.IAPI) As IEnumerable(Of Model.Belmebex.ISpecificationBomItem)
            If aBomItemDTOs Is Nothing Then
                Return New List(Of Model.SpecificationBomItem)
            End If
            Return (From aSpecificationBomItemDTO In aBomItemDTOs
                    Select New Model.SpecificationBomItem(aSpecificationBomItemDTO, aInfoField, aApi)).ToList()
        End Function

        ''' <summary>
        ''' Regulations, allergens and synonyms need only the DTO and the api. None of them is
        ''' linked to a parent or an info field.
        ''' </summary>
        Friend Shared Function GetRegulations(aRegulationDTOs As IEnumerable(Of RegulationDTO), api As API.IAPI) As IReadOnlyCollection(Of Model.IRegulation)
            If aRegulationDTOs Is Nothing Then
                Return New List(Of Model.Regulation)
            End If
            Return (From aRegDTO In aRegulationDTOs
                    Select New Model.Regulation(aRegDTO, api)).ToList()
        End Function
        Friend Shared Function GetAllergens(aAllergenDTOs As IEnumerable(Of AllergenDTO), api As API.IAPI) As IReadOnlyCollection(Of Model.Belmebex.IAllergen)
            If aAllergenDTOs Is Nothing Then
                Return New List(Of Model.Belmebex.Allergen)
            End If
            Return (From aAllDTO In aAllergenDTOs
                    Select New Model.Belmebex.Allergen(aAllDTO, api)).ToList()
        End Function
        Friend Shared Function GetSynonyms(aSynonymDTOs As IEnumerable(Of SynonymFullDTO), api As API.IAPI) As IReadOnlyCollection(Of Model.Belmebex.ISynonym)
            If aSynonymDTOs Is Nothing Then
                Return New List(Of Model.Belmebex.Synonym)
            End If
            Return (From aSynDTO In aSynonymDTOs
                    Select New Model.Belmebex.Synonym(aSynDTO, api)).ToList()
        End Function
        ''' <summary>
        ''' There is no Nothing check here. The DTO and its Language member are read directly, so
        ''' both must be set. FunctionFormat on the DTO maps to FunctionFormatType on the model, and
        ''' every other property maps to the member of the same name.
        ''' </summary>
        Friend Shared Function GetComponentLabelOptions(aComponentLabelOptionsDTO As ComponentLabelOptionsDTO, aAPI As API.IAPI) As Model.Belmebex.IComponentLabelOptions
            Return New Model.Belmebex.ComponentLabelOptions With {.FunctionFormatType = aComponentLabelOptionsDTO.FunctionFormat,
                                                            .HighlightAllergens = aComponentLabelOptionsDTO.HighlightAllergens,
                                                            .IncludeCrossContaminants = aComponentLabelOptionsDTO.IncludeCrossContaminants,
                                                            .NumberOfDecimalsInLabel = aComponentLabelOptionsDTO.NumberOfDecimalsInLabel,
                                                            .PercentRule = aComponentLabelOptionsDTO.PercentRule,
                                                            .Regulation = aComponentLabelOptionsDTO.Regulation,
                                                            .ShowAllergens = aComponentLabelOptionsDTO.ShowAllergens,
                                                            .ShowGroupContents = aComponentLabelOptionsDTO.ShowGroupContents,
                                                            .ShowPercentageBetweenBrackets = aComponentLabelOptionsDTO.ShowPercentageBetweenBrackets,
                                                            .ShowSubComponents = aComponentLabelOptionsDTO.ShowSubComponents,
                                                            .UseContainsStatement = aComponentLabelOptionsDTO.UseContainsStatement,
                                                            .UseDot = aComponentLabelOptionsDTO.UseDot,
                                                            .Language = GetDataLanguage(aComponentLabelOptionsDTO.Language, aAPI)}
        End Function
        ''' <summary>
        ''' The arguments are positional: api, then ID, ShortDescription, Description and
        ''' IsSelected. Reordering them would silently swap the two descriptions. There is no
        ''' Nothing check, so the DTO must be set.
        ''' </summary>
        Friend Shared Function GetDataLanguage(aDataLanguageDTO As BusinessLayer.Interfaces.Model.DataLanguageDTO, aAPI As API.IAPI) As IDataLanguage
            Return New Model.DataLanguage(aAPI, aDataLanguageDTO.ID, aDataLanguageDTO.ShortDescription, aDataLanguageDTO.Description, aDataLanguageDTO.IsSelected)
        End Function
        ''' <summary>
        ''' The CType gives ToList an element type of Model.ICrossContaminant, so both branches
        ''' return a List(Of ICrossContaminant).
        ''' </summary>
        Friend Shared Function GetCrossContaminants(aCrossContaminantDTOs As IEnumerable(Of CrossContaminantFullDTO), aAPI As API.IAPI) As IReadOnlyCollection(Of Model.ICrossContaminant)
            If aCrossContaminantDTOs Is Nothing Then
                Return New List(Of Model.ICrossContaminant)
            End If
            Return (From aCCDTO In aCrossContaminantDTOs
                    Select CType(New Model.Belmebex.CrossContaminant(aCCDTO, aAPI), Model.ICrossContaminant)).ToList()
        End Function

#End Region

    End Class

End Namespace
