Option Strict On
Option Explicit On
Imports RnD.Model.EF
Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Belmebex.Material
Imports RnD.Common.Enums
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Unit
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces.Models
Imports RnD.BusinessLayer.Interfaces.Location
Imports RnD.BusinessLayer.EF.Location
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF.ExtensionMethods

Namespace Material
Public Class Material
    Inherits BusinessObject
    Implements IMaterial

#Region "Private Members"
    Private mAssembler As MaterialAssembler = Nothing
    Private mDynamicQuery As DynamicQueryHelper
    Private mMaterialPlants As MaterialPlants
    Private mLocation As ILocation
    Private mMaterialAttributes As MaterialAttributes
    Private Const mLocalizableProperty As String = "DESCRIPTION"
    Private Const mLocalizableMainProperty As String = "DESCRIPTION_MAIN"
    Private mUtils As Utilities.Utilities = Nothing
    Private mPlantAssembler As MaterialPlantAssembler = Nothing
    ''' <summary>
    ''' This value is the life cycle and the location type of plants created on import. It is also
    ''' the type an existing location must have to be accepted as a plant.
    ''' </summary>
    Private Const mPlantDefaultLifeCycle As Integer = 1000000
    Private Const mPlantDefaultStatus As Integer = 1000006
    Private _mUnitPropertyHandler As UnitPropertyHandler = Nothing
    ''' <summary>
    ''' These helpers are created on first use and reused for the life of this object, all sharing
    ''' Session.
    ''' </summary>
    Private ReadOnly Property UnitPropertyHandler As UnitPropertyHandler
        Get
            If _mUnitPropertyHandler Is Nothing Then
                _mUnitPropertyHandler = New UnitPropertyHandler(Session)
            End If
            Return _mUnitPropertyHandler
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub
#End Region

#Region "PRIVATE HELPERS"
    Public ReadOnly Property Assembler As MaterialAssembler
        Get
            If mAssembler Is Nothing Then
                mAssembler = New MaterialAssembler()
            End If
            Return mAssembler
        End Get
    End Property

    Private ReadOnly Property Utils As Utilities.Utilities
        Get
            If mUtils Is Nothing Then
                mUtils = New Utilities.Utilities(Session)
            End If
            Return mUtils
        End Get
    End Property

    Private ReadOnly Property PlantAssembler As MaterialPlantAssembler
        Get
            If mPlantAssembler Is Nothing Then
                mPlantAssembler = New MaterialPlantAssembler()
            End If
            Return mPlantAssembler
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Gets material header components
    ''' </summary>
    ''' <param name="aMaterialId">Material</param>
    ''' <returns>Material header</returns>
    Public Function GetHeader(ByVal aMaterialId As Decimal) As MaterialDTO Implements IMaterial.GetHeader
        ' Find looks up by primary key and may return an entity already tracked by the context
        ' without querying.
        Dim RndvMaterial = Session.Context.RndvMaterial.Find(aMaterialId)

        If RndvMaterial Is Nothing Then
            Throw New BusinessException(GetTranslatedException("MaterialNotFound"))
        End If

        Dim lMaterialDto = Assembler.Map(RndvMaterial)

        Return lMaterialDto
    End Function

    ''' <summary>
    ''' Gets specification's material plants
    ''' </summary>
    ''' <param name="aSpecId">Specification</param>
    ''' <returns>locations</returns>
    Public Function GetSpecPlants(aSpecId As Decimal) As IEnumerable(Of LocationHeaderDTO) Implements IMaterial.GetSpecPlants
        Dim lMaterial = Utils.GetMaterialOfSpecification(aSpecId)

        If lMaterial Is Nothing Then
            Throw New BusinessException(GetTranslatedException("SpecificationMaterial"))
        End If

        Return GetMaterialPlants(lMaterial)

    End Function

    ''' <summary>
    ''' Get materials that was requested by the filter.
    ''' </summary>
    ''' <param name="aTaskFilters">Filters of task request</param>
    ''' <param name="aLayoutFields">Layout fields list should be returned</param>
    ''' <param name="aOrderBy">Order by fields</param>
    ''' <param name="aSkip">How many item to skip</param>
    ''' <param name="aTake">How may items to take into response</param>
    ''' <param name="aIncludeCount">True if needs to get count of retrieving objects</param>
    ''' <param name="workspaceIds">The workspace ids.</param>
    ''' <returns>Materials with total count value</returns>
    Public Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), aLayoutFields As List(Of String), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aIncludeCount As Boolean = False, Optional ByVal workspaceIds As System.Collections.Generic.List(Of Decimal) = Nothing, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of MaterialDTO) Implements IMaterial.GetHeaders
        Dim lMapping = MaterialAssembler.RndvMaterial_HeaderDto
        Dim lAdditionalFields = BusinessLayer.EF.Layout.LayoutHelpers.AdditionalMappingFields(aLayoutFields)

        ' Attach expressions to map Material attributes
        MapAttributesFromLayout(lAdditionalFields.AttributeIds, lMapping)

        Dim lMaterials As ODataWrapper(Of MaterialDTO) = DynamicQueryHelper.GetHeaders(Of RndvMaterial, MaterialDTO)(aTaskFilters, lMapping, aOrderBy, aSkip, aTake, Nothing, aIncludeCount, aFilterExpression)

        ' Each row triggers its own attribute and translation lookups. The Attributes assignment
        ' below replaces any attributes filled by MapAttributesFromLayout with all attribute
        ' headers of the material.
        For Each lMaterial As MaterialDTO In lMaterials.Value
            ' Units names
            lMaterial.BaseUom = UnitPropertyHandler.GetTranslatedUnit(lMaterial.BaseUom)
            lMaterial.BaseToUnit = UnitPropertyHandler.GetTranslatedUnit(lMaterial.BaseToUnit)

            ' Attributes
            lMaterial.Attributes = Attributes.GetHeaders(lMaterial.ID)

            ' Translations
            lMaterial.Translations = MultiLanguage.GetTranslations(lMaterial)
            lMaterial.LocalizableProperties = MultiLanguage.GetProperties(lMaterial)
        Next

        Return lMaterials
    End Function

    ''' <summary>
    '''  Returns materials count based on filters
    ''' </summary>
    ''' <param name="aTaskFilters">Odata-based filter list</param>
    ''' <param name="aScannedElements">List of elements that should be excluded from result count</param>
    ''' <returns>Count of materials</returns>
    Public Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aScannedElements() As [Decimal], Optional aFilterExpression As String = Nothing) As Integer Implements IMaterial.GetCount
        Dim lScanExp As Expression(Of Func(Of RndvMaterial, Boolean)) = Nothing
        Dim lScannedGenericExpression As DynamicQueryHelper.FindSingleElementById(Of RndvMaterial, Decimal) = AddressOf FindSingleElementByIdImplementation
        ' With no scanned elements no exclusion expression is built, and every filtered material
        ' is counted.
        If aScannedElements IsNot Nothing Then
            lScanExp = DynamicQueryHelper.GetScanningExpression(aScannedElements, lScannedGenericExpression)
        End If

        Return DynamicQueryHelper.GetCount(Of RndvMaterial, MaterialDTO)(aTaskFilters, MaterialAssembler.RndvMaterial_HeaderDto, aOrderBy, lScanExp, aFilterExpression)
    End Function

    ''' <summary>
    ''' Gets material component by material value
    ''' </summary>
    ''' <param name="aMaterialCode">Material value</param>
    ''' <returns>Material with component</returns>
    Public Function GetFull(ByVal aMaterialCode As String) As MaterialDTO Implements IMaterial.GetFull
        Dim lMaterial As New MaterialDTO()
        ' SingleOrDefault throws if more than one material has this value. An unknown code returns
        ' an empty MaterialDTO, not Nothing, and this overload leaves Attributes and
        ' LocalizableProperties unset.
        Dim lRndvMaterial = Session.Context.RndvMaterial.SingleOrDefault(Function(s) s.MA_VALUE.Equals(aMaterialCode))

        If lRndvMaterial IsNot Nothing Then
            lMaterial = Assembler.Map(lRndvMaterial)
            lMaterial.Plants = GetMaterialPlants(lRndvMaterial)
            lMaterial.Translations = MultiLanguage.GetTranslations(lMaterial)
        End If

        Return lMaterial
    End Function

    ''' <summary>
    ''' Gets material component by the identifier
    ''' </summary>
    ''' <param name="id">material identifier</param>
    ''' <returns>Material with component</returns>
    Public Function GetFull(ByVal id As Decimal) As MaterialDTO Implements IMaterial.GetFull
        Dim lMaterial As New MaterialDTO()
        ' An unknown id also returns an empty MaterialDTO rather than Nothing.
        Dim lRndvMaterial = Session.Context.RndvMaterial.SingleOrDefault(Function(s) s.MA.Equals(id))

        If lRndvMaterial IsNot Nothing Then
            lMaterial = Assembler.Map(lRndvMaterial)
            lMaterial.Plants = GetMaterialPlants(lRndvMaterial)
            lMaterial.Attributes = GetMaterialAttributes(lRndvMaterial, False)
            lMaterial.Translations = MultiLanguage.GetTranslations(lMaterial)
            lMaterial.LocalizableProperties = MultiLanguage.GetProperties(lMaterial)
        End If

        Return lMaterial
    End Function

    ''' <summary>
    ''' Updates material
    ''' </summary>
    ''' <param name="aNewMaterial">New data</param>
    ''' <param name="aOldMaterial">Old data</param>
    ''' <param name="aParentObject">The parent object (if supplied then log history of parent object will be updated)</param>
    Public Sub UpdateMaterial(aNewMaterial As MaterialDTO, aOldMaterial As MaterialDTO, Optional aParentObject As IEntity = Nothing) Implements IMaterial.UpdateMaterial
        Dim lComparer As CompareLogic = Utilities.CompareObjectsUtils.GetObjectComparer(GetType(MaterialDTO))
        Dim lDiff As ComparisonResult = lComparer.Compare(aNewMaterial, aOldMaterial)

        ' Only the material row depends on this comparison. Plants, attributes and translations
        ' below are updated every time.
        If lDiff.Differences.Any() Then
            UpdateOrAddMaterialRecord(aNewMaterial, aOldMaterial)
        End If

        ' Null plant lists are passed as empty lists.
        Plants.Update(If(aNewMaterial.Plants IsNot Nothing, aNewMaterial.Plants.ToList(), New List(Of LocationHeaderDTO)()), If(aOldMaterial.Plants IsNot Nothing, aOldMaterial.Plants.ToList(), New List(Of LocationHeaderDTO)()), aNewMaterial, aParentObject)
        Attributes.UpdateAttributes(aNewMaterial, aOldMaterial)

        MultiLanguage.UpdateTranslations(aNewMaterial)
    End Sub

    ''' <summary>
    ''' Imports material from Erp System
    ''' </summary>
    ''' <param name="aMaterialShortDesc">Material short description (unique name) to be imported</param>
    ''' <param name="aNewMaterial">New material data</param>
    ''' <returns>The imported material</returns>
    Public Function ImportMaterialFromERP(aMaterialShortDesc As String, aNewMaterial As ERPMaterialDTO) As MaterialDTO Implements IMaterial.ImportMaterialFromERP

        ' The material has to exist
        Dim lOldMaterial = Session.Context.RndvMaterial.FirstOrDefault(Function(x) x.MA_VALUE = aMaterialShortDesc)

        If lOldMaterial Is Nothing Then
            Throw New BusinessException(GetTranslatedException("MaterialNotExists"))
        End If

        ' The base units have to match
        If Not lOldMaterial.BASE_UOM.Equals(aNewMaterial.BaseUom) Then
            ' String.Equals is an exact, case-sensitive comparison, so the ERP base unit must
            ' match the stored one character for character.
            Throw New BusinessException(GetTranslatedException("UnitsNotMatched"))
        End If

        ' This is read before any change so that the previous plant list can be passed to
        ' Plants.Update as the old state.
        Dim lOldMaterialDTO = GetFull(lOldMaterial.MA)

        ' get the list of plants to be imported
        Dim lLocations As List(Of LocationHeaderDTO) = GetPlantsToImport(aNewMaterial.Plants)

        ' verify that the BoMs for the material's specs don't contain locations outside the preferred plants
        If Not ValidateBomHeaderLocations(aMaterialShortDesc, lLocations) Then
            ' Specs are matched by the old short description here, so this check must run before
            ' UpdateRelatedObjects renames SP_VALUE to the ERP value. When it throws, any plants
            ' created by GetPlantsToImport have already been added to the context.
            Throw New BusinessException(GetTranslatedException("PlantsNotMatched"))
        End If

        ' update preferred plants
        Plants.Update(If(lLocations IsNot Nothing, lLocations, New List(Of LocationHeaderDTO)()), If(lOldMaterialDTO.Plants IsNot Nothing, lOldMaterialDTO.Plants.ToList(), New List(Of LocationHeaderDTO)()), lOldMaterialDTO, Nothing)

        ' update translations
        UpdateTranslationsForImportedMaterial(aNewMaterial, lOldMaterial, lOldMaterialDTO)

        ' update existing references to this material
        UpdateRelatedObjects(lOldMaterial.MA, aNewMaterial.ERPMaterialValue)

        ' update the material object with the new data
        Dim lNewMaterial As RndvMaterial = GetImportedMaterialEntity(lOldMaterial, aNewMaterial)

        ' lNewMaterial is lOldMaterial itself, so the ERP values are already on the tracked entity
        ' when this call runs.
        Session.Context.Entry(lOldMaterial).CurrentValues.SetValues(lNewMaterial)

        ' Get Material with updated values.
        Dim lMaterial = GetFull(lOldMaterial.MA)

        ' Insert event to update Specifications in DEV upon specific action initiation.
        InsertEventToUpdateSpecsInDev(lMaterial)

        Return lMaterial
    End Function

    ''' <summary>
    ''' Gets list of plants for create external material
    ''' </summary>
    ''' <param name="aPlantLocations">plant locations</param>
    ''' <returns>plant locations list</returns>
    Public Function GetPlantsForCreateExternalMaterial(aPlantLocations As List(Of MaterialLocationFullDTO)) As List(Of LocationHeaderDTO) Implements IMaterial.GetPlantsForCreateExternalMaterial
        Return GetPlantsToImport(aPlantLocations)
    End Function

    ''' <summary>
    ''' Insert Event to WORK_OBJ table for Material update in /Material/MaterialsDetails screen.
    ''' </summary>
    ''' <param name="aNewMaterialDTO">Updated Material object.</param>
    Private Sub InsertEventToUpdateSpecsInDev(aNewMaterialDTO As MaterialDTO)
        Dim lEventDetails As Utilities.CustomKeyValuePair(Of String, Object)() = New Utilities.CustomKeyValuePair(Of String, Object)() {
            New Utilities.CustomKeyValuePair(Of String, Object)("MA", aNewMaterialDTO.ID.Value)
        }

        Dim lPrimaryKeyList = New List(Of Common.Model.PrimaryKey)()
        lPrimaryKeyList.Add(New Common.Model.PrimaryKey() With {.Name = "Material", .Value = aNewMaterialDTO.ID.Value})
        ' This is the same event that UpdateOrAddMaterialRecord raises when a reimported
        ' material's description changes.
        InsertEvent(lPrimaryKeyList, ObjectType.Material, aNewMaterialDTO.ID.Value, EventType.MATERIAL_REIMPORTED, lEventDetails)
    End Sub

    ''' <summary>
    ''' Updates material plants
    ''' </summary>
    ''' <param name="aMaterialId">Material</param>
    ''' <param name="aNewPlants">New plants</param>
    ''' <param name="aOldPlants">Old plants</param>
    Public Sub UpdateSpecificationPlants(aMaterialId As Decimal, aNewPlants As IEnumerable(Of LocationHeaderDTO), aOldPlants As IEnumerable(Of LocationHeaderDTO)) Implements IMaterial.UpdateSpecificationPlants
        Dim lMaterialDTO = GetFull(aMaterialId)

        ' update preferred plants
        Plants.Update(If(aNewPlants IsNot Nothing, aNewPlants.ToList(), New List(Of LocationHeaderDTO)()), If(aOldPlants IsNot Nothing, aOldPlants.ToList(), New List(Of LocationHeaderDTO)()), lMaterialDTO, Nothing)
    End Sub

    ''' <summary>
    ''' Creates material
    ''' </summary>
    ''' <param name="aMaterialValue">The name of the new material</param>
    ''' <param name="aMaterialDescription">The description of the new material</param>
    ''' <returns>New material</returns>
    Public Function CreateMaterial(Optional ByVal aMaterialValue As String = "", Optional ByVal aMaterialDescription As String = "") As MaterialDTO Implements IMaterial.CreateMaterial
        Dim lRndvMaterial As New RndvMaterial()
        ' The id is taken from the sequence now, but the entity is never added to the context. A
        ' row appears only when UpdateMaterial later finds a difference and inserts it.
        lRndvMaterial.MA = SequenceGenerator.GetSequence(Of RndvMaterial)()
        lRndvMaterial.MA_VALUE = aMaterialValue
        ' "ELRIVEL" marks a locally created material. GetMaterialPlants and the reimport event treat
        ' this source differently.
        lRndvMaterial.MA_SOURCE = "ELRIVEL"
        lRndvMaterial.ACTIVE = NullableBool.Yes
        lRndvMaterial.DESCRIPTION = aMaterialDescription
        lRndvMaterial.BASE_UOM = ""
        lRndvMaterial.BASE_TO_UNIT = ""

        Dim lMaterialDto = Assembler.Map(lRndvMaterial)

        Dim lOldRndvObjects As RndvObjects = Session.Cache.GetRndvObjects(ObjectType.Material, Session.Context)
        ' LogHistory follows the object-type setting in the session cache, as InsertMaterial does
        ' for LOG_HS.
        lMaterialDto.LogHistory = lOldRndvObjects.LOG_HS

        Return lMaterialDto
    End Function

    ''' <summary>
    ''' Make material as Active
    ''' </summary>
    ''' <param name="aMaterialId">Material to update</param>
    Public Sub MakeActive(ByVal aMaterialId As [Decimal]) Implements IMaterial.MakeActive
        Dim lRndvMaterial = Session.Context.RndvMaterial.FindFast(Session.Context, aMaterialId)

        If IsNothing(lRndvMaterial) Then
            Throw New BusinessException(GetTranslatedException("MaterialNotExists"))
        End If

        ' Only the tracked entity changes and nothing is saved here. A material that is already
        ' active is left as it is.
        If lRndvMaterial.ACTIVE = NullableBool.No Then
            lRndvMaterial.ACTIVE = NullableBool.Yes
        End If
    End Sub

    ''' <summary>
    '''  Make material as Historic
    ''' </summary>
    ''' <param name="aMaterialId">Material to update</param>
    Public Sub MakeHistoric(ByVal aMaterialId As [Decimal]) Implements IMaterial.MakeHistoric
        Dim lRndvMaterial = Session.Context.RndvMaterial.FindFast(Session.Context, aMaterialId)

        If IsNothing(lRndvMaterial) Then
            Throw New BusinessException(GetTranslatedException("MaterialNotExists"))
        End If

        ' Only the tracked entity changes and nothing is saved here. A material that is already
        ' historic is left as it is.
        If lRndvMaterial.ACTIVE = NullableBool.Yes Then
            lRndvMaterial.ACTIVE = NullableBool.No
        End If
    End Sub

    ''' <summary>
    ''' The generic expression to implement search single element by its value
    ''' </summary>
    ''' <param name="aScannedElement">The element value</param>
    ''' <returns>Lambda expression to match the entity by its value</returns>
    Friend Shared Function FindSingleElementByIdImplementation(aScannedElement As Decimal) As  _
        Expression(Of Func(Of RndvMaterial, Boolean))
        ' This is returned as an expression so Entity Framework can translate the match to SQL.
        Return Function(x) x.MA = aScannedElement
    End Function

#End Region

#Region "PRIVATE Methods"
    Private Sub UpdateOrAddMaterialRecord(aNewMaterial As MaterialDTO, aOldMaterial As MaterialDTO)
        ' This keeps the description from aNewMaterial so the DTO can be given it back after
        ' mapping.
        Dim lOldMaterialDesc = aNewMaterial.Description

        Dim lRndvMaterial As RndvMaterial = Session.Context.RndvMaterial.FindFast(Session.Context, aNewMaterial.ID.Value)

        If lRndvMaterial Is Nothing Then
            ' Equal ids mean the DTO is a new material, as from CreateMaterial, which reserves an
            ' id without adding a row.
            If (aNewMaterial.ID = aOldMaterial.ID) Then
                InsertMaterial(aNewMaterial)
            Else
                InsertMaterial(aNewMaterial, aOldMaterial)
            End If
        Else

            ' If Description was updated, convert it's translation to original language (only for NON EN langauge)
            ' Update Description with main translation for updated language 
            If (Session.LanguageId > 1 AndAlso aNewMaterial.Description <> aOldMaterial.Description) Then
                ' The edited text is stored as the current language's translation. The DTO
                ' description is then swapped for DESCRIPTION_MAIN so that the row keeps its
                ' main-language text after mapping.
                UpdateTranslations(aNewMaterial)
                aNewMaterial.Description = lRndvMaterial.GetValueOfPrivateProperty(mLocalizableMainProperty)
            End If

            ' Get Primary key of rnd_unit for Update.
            aNewMaterial.BaseToUnit = UnitPropertyHandler.GetUnitMainProperty(aNewMaterial.BaseToUnit)
            ' GetHeaders returns translated unit names, so they are turned back into unit keys
            ' before being written.
            aNewMaterial.BaseUom = UnitPropertyHandler.GetUnitMainProperty(aNewMaterial.BaseUom)

            Dim lNewRndvMaterial As RndvMaterial = Assembler.Map(aNewMaterial)

            'Assign Original Value after Map.
            aNewMaterial.Description = lOldMaterialDesc

            lRndvMaterial.WHAT = EnumExtensions.GetDescription(What.UpdateMaterial)
            Session.Context.Entry(lRndvMaterial).CurrentValues.SetValues(lNewRndvMaterial)
            'Record MATERIAL_REIMPORTED event in WORK_OBJ table if aNewMaterial is a reimported material with updated short Description.
            If aNewMaterial.MaterialSource <> "ELRIVEL" AndAlso aNewMaterial.Description <> aOldMaterial.Description Then
                ' The description has been restored by now, so the check compares the user's text
                ' with the old one. Materials with source "ELRIVEL" never raise this event.
                Dim lEventDetails As Utilities.CustomKeyValuePair(Of String, Object)() = New Utilities.CustomKeyValuePair(Of String, Object)() {
                    New Utilities.CustomKeyValuePair(Of String, Object)("MA", aNewMaterial.ID.Value)
                }

                Dim lPrimaryKeyList = New List(Of Common.Model.PrimaryKey)()
                lPrimaryKeyList.Add(New Common.Model.PrimaryKey() With {.Name = "Material", .Value = aNewMaterial.ID.Value})
                InsertEvent(lPrimaryKeyList, ObjectType.Material, aNewMaterial.ID.Value, EventType.MATERIAL_REIMPORTED, lEventDetails)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the translations (Description)
    ''' </summary>
    ''' <param name="aMaterial">The material with updated data</param>
    Private Sub UpdateTranslations(aMaterial As MaterialDTO)
        ' Only the first localized property of the current-language translation is overwritten. If
        ' that language has no translation, one with a DESCRIPTION entry is added.
        Dim lCurrentTrans As TranslationDTO = aMaterial.Translations.Where(Function(x) x.LanguageId = Session.LanguageId).FirstOrDefault()

        If lCurrentTrans IsNot Nothing Then
            Dim lCurrentText As Utilities.CustomKeyValuePair(Of String, String) = lCurrentTrans.LocalizedProperties.FirstOrDefault()
            If lCurrentText IsNot Nothing Then
                lCurrentText.Value = aMaterial.Description
            End If
        Else
            ' Need to insert new translation
            Dim lNewTrans As New TranslationDTO() With {.LanguageId = Session.LanguageId, .LocalizedProperties = New List(Of Utilities.CustomKeyValuePair(Of String, String))()}
            Dim lDescPair As Utilities.CustomKeyValuePair(Of String, String) = New Utilities.CustomKeyValuePair(Of String, String)(mLocalizableProperty, aMaterial.Description)
            lNewTrans.LocalizedProperties.Add(lDescPair)
            aMaterial.Translations.Add(lNewTrans)
        End If
    End Sub

    ''' <summary>
    ''' gets material plants
    ''' </summary>
    ''' <param name="aRndvMaterial">Material db model</param>
    ''' <param name="aStrict">Flag allows to include reference data</param>
    ''' <returns>Location list</returns>
    Public Function GetMaterialPlants(aRndvMaterial As RndvMaterial, Optional ByVal aStrict As Boolean = False) As IEnumerable(Of LocationHeaderDTO)
        Dim lRes As New List(Of LocationHeaderDTO)

        ' Materials with source "ELRIVEL" are shown with every plant from Location.GetPlants unless
        ' aStrict is set. Only other sources use their own RndvMaterialLo links.
        If Not aStrict AndAlso aRndvMaterial.MA_SOURCE = "ELRIVEL" Then
            Return Location.GetPlants()
        End If

        If aRndvMaterial.RndvMaterialLo IsNot Nothing Then
            For Each lMaterialLocation In aRndvMaterial.RndvMaterialLo
                If (lMaterialLocation.RndvLo IsNot Nothing) Then
                    Dim lLoDTO As LocationHeaderDTO = New LocationHeaderDTO()
                    CustomMapper.Map(lMaterialLocation.RndvLo, lLoDTO)
                    lRes.Add(lLoDTO)
                End If
            Next
        End If

        Return lRes.AsEnumerable()
    End Function

    ''' <summary>
    ''' gets material attributes
    ''' </summary>
    ''' <param name="aRndvMaterial">Material db model</param>
    ''' <param name="aStrict">Flag allows to include reference data</param>
    ''' <returns>Attribute list</returns>
    Public Function GetMaterialAttributes(aRndvMaterial As RndvMaterial, Optional ByVal aStrict As Boolean = False) As IEnumerable(Of AttributeDTO)
        Dim lRes As New List(Of AttributeDTO)

        If Not aStrict Then
            Return Attributes.GetHeaders(aRndvMaterial.MA)
        End If

        If aRndvMaterial.RndvMaterialAu IsNot Nothing Then
            For Each lRndvMatAu In aRndvMaterial.RndvMaterialAu
                If (lRndvMatAu.RndvAu IsNot Nothing) Then
                    Dim lLoDTO As AttributeDTO = New AttributeDTO()
                    CustomMapper.Map(lRndvMatAu.RndvAu, lLoDTO)
                    lRes.Add(lLoDTO)
                End If
            Next
        End If

        Return lRes.AsEnumerable()
    End Function

#Region "InsertMaterial"
    Private Sub InsertMaterial(aNewMaterialDto As MaterialDTO, Optional ByVal aOldMaterialDto As MaterialDTO = Nothing)
        Dim lNewRndvMaterial As New RndvMaterial()
        Dim lOldRndvMaterial As New RndvMaterial()
        Assembler.MapDto(aNewMaterialDto, lNewRndvMaterial)
        Dim lOldRndvObjects = Session.Cache.GetRndvObjects(ObjectType.Material, Session.Context)

        ' Get Primary key of rnd_unit
        lNewRndvMaterial.BASE_UOM = UnitPropertyHandler.GetUnitMainProperty(aNewMaterialDto.BaseUom)
        lNewRndvMaterial.BASE_TO_UNIT = UnitPropertyHandler.GetUnitMainProperty(aNewMaterialDto.BaseToUnit)

        lNewRndvMaterial.LOG_HS = lOldRndvObjects.LOG_HS

        If aOldMaterialDto IsNot Nothing Then
            Assembler.MapDto(aOldMaterialDto, lOldRndvMaterial)
        End If

        ' The code comparison ignores case and skips the material's own id, so saving a material
        ' again does not clash with itself.
        Dim lAnyDuplicateMaterial = Session.Context.RndvMaterial.Where(Function(lMa) lMa.MA_VALUE.ToLower() = lNewRndvMaterial.MA_VALUE.ToLower() AndAlso lMa.MA <> lNewRndvMaterial.MA).Select(Function(lMa) lMa).Any()

        If lAnyDuplicateMaterial Then
            Throw New BusinessException(GetTranslatedException("SameMaterialCode"))
        End If

        ' This is checked after the duplicate test, so a duplicate code is reported first.
        If String.IsNullOrEmpty(lNewRndvMaterial.DESCRIPTION) Then
            Throw New BusinessException(GetTranslatedException("EmptyDescription"))
        End If

        'Log event in WORK_HS table. 
        lNewRndvMaterial.WHAT = EnumExtensions.GetDescription(What.InsertMaterial)

        Session.Context.RndvMaterial.AddFast(Session.Context, lNewRndvMaterial)
    End Sub

#End Region

#Region "Map Attributes From Layout"
    ''' <summary>
    ''' Adds mapping for specified attributes
    ''' </summary>
    ''' <param name="attributeIds">List of attributeIds to add to layout dto</param>
    ''' <param name="requestMapping">Mapping request to add attributes to</param>
    Private Sub MapAttributesFromLayout(attributeIds As ICollection(Of Decimal), ByRef requestMapping As Expression(Of Func(Of RndvMaterial, MaterialDTO)))
        ' Without requested attribute ids the mapping stays unchanged. Otherwise requestMapping is
        ' replaced, through ByRef, by the combined expression.
        If attributeIds.Count > 0 Then
            ' This is an expression tree translated by Entity Framework. The RndvAu null checks
            ' supply defaults for attributes without a definition row, and matching attributes are
            ' ordered by VALUE.
            Dim lAttributeListMapping As Expression(Of Func(Of RndvMaterial, MaterialDTO)) =
                Function(aSource) New MaterialDTO With {
                    .Attributes = aSource.RndvMaterialAu.Where(Function(au) attributeIds.Contains(au.AU)).OrderBy(Function(au) au.VALUE).Select(Function(au) New AttributeDTO With {
                        .ParentId = aSource.MA,
                        .ID = au.AU,
                        .ObjectVersion = au.AU_VERSION,
                        .Value = au.VALUE,
                        .Description = If(au.RndvAu Is Nothing, Nothing, au.RndvAu.DESCRIPTION),
                        .IsProtected = If(au.RndvAu Is Nothing, ThreeState.No, au.RndvAu.IS_PROTECTED),
                        .IsSingleValued = If(au.RndvAu Is Nothing, NullableBool.Yes, au.RndvAu.SINGLE_VALUED),
                        .AllowsNewValues = If(au.RndvAu Is Nothing, NullableBool.No, au.RndvAu.NEW_VAL_ALLOWED),
                        .IsStoredInDb = If(au.RndvAu Is Nothing, "0", au.RndvAu.STORE_DB),
                        .ValueListType = If(au.RndvAu Is Nothing, ValueListType.None, au.RndvAu.VALUE_LIST_TP),
                        .RunMode = If(au.RndvAu Is Nothing, "H", au.RndvAu.RUN_MODE),
                        .Service = If(au.RndvAu Is Nothing, Nothing, au.RndvAu.SERVICE),
                        .CfValue = If(au.RndvAu Is Nothing, Nothing, au.RndvAu.CF_VALUE),
                        .Sequence = au.AUSEQ,
                        .ShortDescription = au.RndvAu.SHORT_DESC
                    })
                }

            requestMapping = RnD.BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(requestMapping, lAttributeListMapping)
        End If
    End Sub

#End Region

    Private Sub UpdateRelatedObjects(aMaterial As Decimal, aNewShortDesc As String)
        Dim lMaterial As Decimal = aMaterial

        ' The material's specs are found through RndvSpContext by material id, not by their
        ' current SP_VALUE.
        Dim lMaterialSpIds = Session.Context.RndvSpContext.Where(Function(x) x.MA = lMaterial).Select(Function(x) x.SP).Distinct().ToList()

        Dim lSpecs = Session.Context.RndvSp.Where(Function(x) lMaterialSpIds.Contains(x.SP)).ToList()
        For Each lSp In lSpecs
            lSp.SP_VALUE = aNewShortDesc
        Next

        Dim lSpecIcs = Session.Context.RndvSpIc.Where(Function(x) lMaterialSpIds.Contains(x.SP)).ToList()
        For Each lSpecIc In lSpecIcs
            lSpecIc.SP_VALUE = aNewShortDesc
        Next

        Dim lBomItems = Session.Context.RndvBomItem.Where(Function(x) lMaterialSpIds.Contains(x.SP)).ToList()
        For Each lBomItem In lBomItems
            lBomItem.SP_VALUE = aNewShortDesc
        Next

        ' This also renames the component value on BOM items that use one of these specs as a
        ' component.
        Dim lBoMComponentItems = Session.Context.RndvBomItem.Where(Function(x) lMaterialSpIds.Contains(x.COMPONENT_SP)).ToList()
        For Each lBoMComponentItem In lBoMComponentItems
            lBoMComponentItem.COMPONENT_SP_VALUE = aNewShortDesc
        Next

        Dim lFormulationSpecMaterials = Session.Context.RndvFmMat.Where(Function(x) lMaterialSpIds.Contains(x.SP)).ToList()
        For Each lFormulationSpecMaterial In lFormulationSpecMaterials
            lFormulationSpecMaterial.MATERIAL_VALUE = aNewShortDesc
        Next
    End Sub

    Private Function GetImportedMaterialEntity(aOldMaterial As RndvMaterial, aNewMaterial As ERPMaterialDTO) As RndvMaterial
        ' This changes the given entity in place and returns it. No copy is made.
        Dim lNewMaterial As RndvMaterial = aOldMaterial
        lNewMaterial.MA_VALUE = aNewMaterial.ERPMaterialValue
        lNewMaterial.MA_SOURCE = aNewMaterial.MaterialSource
        lNewMaterial.DESCRIPTION = aNewMaterial.Description
        lNewMaterial.BASE_UOM = aNewMaterial.BaseUom
        Return lNewMaterial
    End Function

    ''' <summary>
    ''' Updates translations of the imported material
    ''' </summary>
    ''' <param name="aNewMaterial">The new material object</param>
    ''' <param name="aOldMaterial">The old material object db entity</param>
    ''' <param name="aOldMaterialDTO">The old material object dto</param>
    Private Sub UpdateTranslationsForImportedMaterial(aNewMaterial As ERPMaterialDTO, aOldMaterial As RndvMaterial, aOldMaterialDTO As MaterialDTO)
        ' The DTO's translations are replaced wholesale by the ERP ones before they are saved.
        aOldMaterialDTO.Translations = aNewMaterial.Translations
        MultiLanguage.UpdateTranslations(aOldMaterialDTO)
        ' Remove deleted translations from language table
        If (aNewMaterial.Translations IsNot Nothing AndAlso aNewMaterial.Translations.Count = 0) Then
            Session.Context.RndvMaterialLang.RemoveRange(aOldMaterial.RndvMaterialLang)
        End If
    End Sub

#End Region

#Region "Helpers Properties"
    Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
        Get
            If mDynamicQuery Is Nothing Then mDynamicQuery = New DynamicQueryHelper(Session)
            Return mDynamicQuery
        End Get
    End Property

    Private ReadOnly Property Plants As MaterialPlants
        Get
            If mMaterialPlants Is Nothing Then mMaterialPlants = New MaterialPlants(Session)
            Return mMaterialPlants
        End Get
    End Property

    Private ReadOnly Property Attributes As MaterialAttributes
        Get
            If mMaterialAttributes Is Nothing Then mMaterialAttributes = New MaterialAttributes(Session)
            Return mMaterialAttributes
        End Get
    End Property

    Private ReadOnly Property Location As ILocation
        Get
            If mLocation Is Nothing Then mLocation = New BusinessLayer.EF.Location.Location(Session)
            Return mLocation
        End Get
    End Property

#End Region

#Region "ERP Materials"

    Private Function ValidateBomHeaderLocations(aMaterialShortDesc As String, aPlants As List(Of LocationHeaderDTO)) As Boolean
        ' get specs of imported material
        Dim lMaterialSpecIds = Session.Context.RndvSp.Where(Function(lSp) lSp.SP_VALUE = aMaterialShortDesc).Select(Function(x) x.SP).ToList()
        ' These are the distinct LO values of all BOM headers of the material's specs. Every one
        ' must be among the imported plants. With no specs or no BOMs the check passes.
        Dim lMaterialBoMIds = Session.Context.RndvBomHeader.Where(Function(lBh) lMaterialSpecIds.Contains(lBh.SP)).Select(Function(x) x.LO).Distinct().ToList()
        Dim lPlantIds = aPlants.Select(Function(lLo) lLo).Select(Function(x) x.ID).ToList()
        For Each lBoMLocation In lMaterialBoMIds
            If Not lPlantIds.Contains(lBoMLocation) Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Gets the plants to be imported
    ''' </summary>
    ''' <param name="aPlants">list of each material plant and if it should be imported as new location entity</param>
    ''' <returns>list of locations in model and in DTO</returns>
    Private Function GetPlantsToImport(aPlants As List(Of MaterialLocationFullDTO)) As List(Of LocationHeaderDTO)
        Dim lRes As New List(Of LocationHeaderDTO)
        For Each lPlant In aPlants
            ' SingleOrDefault throws if two locations share the short description. A match is
            ' found whatever its ACTIVE flag is.
            Dim lLocationDtoEntity = Session.Context.RndvLo.Where(Function(lLo) lLo.SHORT_DESC = lPlant.ShortDescription).Select(CustomMapper.RndvLo_Dto).SingleOrDefault()
            If (lLocationDtoEntity IsNot Nothing) Then
                ' InsertNewPlant gives new plants this LO_TYPE, so they pass this check on later
                ' imports. An existing location of any other type stops the whole import.
                If lLocationDtoEntity.LocationType = mPlantDefaultLifeCycle Then
                    PlantAssembler.AssignProperties(lPlant, lLocationDtoEntity)
                    ' The input plant object itself goes into the result, once AssignProperties
                    ' has been called with the found location.
                    lRes.Add(lPlant)
                Else
                    Throw New BusinessException(String.Format(GetTranslatedException("NotPlantLocation"), lPlant.ShortDescription))
                End If
            ElseIf (String.IsNullOrWhiteSpace(lPlant.ShortDescription)) Then
                ' This is reached only when no location matched. A blank short description is
                ' rejected rather than created as a plant.
                Throw New BusinessException(String.Format(GetTranslatedException("InvalidPlantShortDescription"), lPlant.ShortDescription))
            Else

                ' A plant unknown to the system is created here, with its id taken from the RndvLo
                ' sequence.
                Dim lNewDBLocation As RndvLo = InsertNewPlant(lPlant.ShortDescription)
                Dim lLocation As New LocationHeaderDTO()

                CustomMapper.Map(lNewDBLocation, lLocation)
                PlantAssembler.AssignProperties(lPlant, lLocation)

                lRes.Add(lPlant)
            End If
        Next

        Return lRes
    End Function

    ''' <summary>
    ''' Inserts new plant as location
    ''' </summary>
    ''' <param name="aPlant">plant</param>
    ''' <returns>entity DB model</returns>
    Private Function InsertNewPlant(aPlant As String) As RndvLo
        ' create new Plant
        Dim lNetSequence As Decimal = SequenceGenerator.GetSequence(Of RndvLo)()

        ' A new plant takes its short description as its description too, and the server's local
        ' time zone. LO_TYPE and LC are both set to mPlantDefaultLifeCycle.
        Dim lNewLocation As New RndvLo() With {
            .LO = lNetSequence,
            .SHORT_DESC = aPlant,
            .DESCRIPTION = aPlant,
            .LO_TYPE = mPlantDefaultLifeCycle,
            .LC = mPlantDefaultLifeCycle,
            .SS = mPlantDefaultStatus,
            .ALLOW_MODIFY = Enums.AllowModify.Yes,
            .ACTIVE = Enums.NullableBool.Yes,
            .TIMEZONE = TimeZoneInfo.Local.Id
        }

        'Log event in WORK_HS table. 
        lNewLocation.WHAT = (What.InsertLocation).ToString()
        lNewLocation.LOG_HS = Enums.NullableBool.Yes

        'Get the maximum active version of the life cycle for LO 
        Dim lMaxLcVersion = VersionValidator.GetActiveVersion(Of RndvLc)(lNewLocation.LC, -1)
        ' LC_VERSION comes from the active version of that life cycle.
        lNewLocation.LC_VERSION = lMaxLcVersion

        lNewLocation.TRANSFERRED = NullableBool.No
        lNewLocation.LAST_MODIFIED = DateTime.UtcNow

        'Add the newly created entity into database. 
        Session.Context.RndvLo.AddFast(Session.Context, lNewLocation)

        Return lNewLocation
    End Function

#End Region

End Class
End Namespace
