' Builds formulation material trees for a request from a specification, plus the calculation
' results shown against them. When a BOM header is found and the specification has BOM items, the
' BOM is exploded and turned into a material hierarchy. Otherwise a single material is filled from
' the specification's own fields. Each path then hands the material to a loader that adds layouts,
' parameters and similar data. The collaborating services are created lazily and bound to this
' instance's session. Two overload families exist: one works on a full request DTO and writes its
' header into that request's FormulaWorkbench, the other works from a bare request id plus a
' layout.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports KellermanSoftware.CompareNetObjects
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Location
Imports RnD.BusinessLayer.EF.Unit
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Location
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Common.Model
Imports RnD.Customizations.API
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.Model.EF

Namespace Formulation

    Partial Public Class FormulationMaterials
        Inherits FWBBusinessObject
        Implements IFormulationMaterials

        'Private Declarations
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(FormulationMaterials))
        Private mLocationType As ILocationType
        Private mLocations As ILocationLinks
        Private mLayouts As IFormulationAssignedLayouts
        Private mParameters As IFormulationMaterialParameters
        Private mCalculatedParameters As IFormulationMaterialCalculatedParameters
        Private mMaterialAttributes As IFormulationMaterialAttributes
        Private mComponents As IFormulationMaterialComponents
        Private mMaterialPrices As IFormulationPrices
        Private mBomHeader As IFormulationBomHeader
        Private mCalculationsHelper As FwbCalculationsHelper
        Private mValueFormatter As ValueFormatter
        Private mSpecification As ISpecification
        Private mBillofMaterialExplosion As IBillOfMaterialExplosion
        Private mBillOfMaterial As IBillOfMaterial
        Private mPPSG As ISpecificationPPSG
        Private mStatusesList As List(Of RndvSs)

        Private Const cPrefTp As String = "fwb"
        Private Const cPrefNameSaveToSpec As String = "fwbSaveToSpecUnit"

        ''' <summary>
        ''' A single-element array holding the triple-underscore separator, which is the form
        ''' String.Split's string-array overload takes.
        ''' </summary>
        Private Shared ReadOnly mSplitElement As String() = {"___"}
        Private Const MATERIAL_ATTRIBUTE_TYPE As Decimal = 0D

        '~~
        'Constructor
        Public Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
            ' Ties every record this object creates or logs to the formulation-material object
            ' type, using the enum member's description text as the abbreviation.
            Me.ObjectTypeAbbreviation = RnD.Common.Enums.ObjectType.FmMaterial.GetDescription()
        End Sub

        'Protected Methods
        '~~Implementation of FWBBusinessObject
        Protected Overrides Property ObjectTypeAbbreviation As String

        Public Sub SetAutoPersistChangesValue(ByVal aValue As Boolean) Implements IFormulationMaterials.SetAutoPersistChangesValue
            ' The flag is stored in the session cache, so it is shared by every business object on
            ' the same session. The cast throws InvalidCastException if the session does not
            ' implement IBusinessLayerSession.
            DirectCast(Session, IBusinessLayerSession).Cache.FWBAutoPersistChanges = aValue
        End Sub

        Public Function GetAutoPersistChangesValue() As Boolean Implements IFormulationMaterials.GetAutoPersistChangesValue
            ' Reads the same cache flag that SetAutoPersistChangesValue writes, here through
            ' Session.Cache without the cast.
            Return Session.Cache.FWBAutoPersistChanges
        End Function

        Private _mUnitPropertyHandler As UnitPropertyHandler = Nothing
        ''' <summary>
        ''' Created on first use and then reused for the lifetime of this instance, like the other
        ''' lazy properties below.
        ''' </summary>
        Private ReadOnly Property UnitPropertyHandler As UnitPropertyHandler
            Get
                If _mUnitPropertyHandler Is Nothing Then
                    _mUnitPropertyHandler = New UnitPropertyHandler(Session)
                End If
                Return _mUnitPropertyHandler
            End Get
        End Property

        '~~ Must not have the [WithStatuses] attribute -> leads to recursive call -> stack overflow
        Private ReadOnly Property Locations As RnD.BusinessLayer.Interfaces.Location.ILocationLinks
            Get
                If mLocations Is Nothing Then mLocations = New RnD.BusinessLayer.EF.Location.LocationLinks(Me.Session)
                Return mLocations
            End Get
        End Property

        Private ReadOnly Property LocationType As RnD.BusinessLayer.Interfaces.Location.ILocationType
            Get
                If mLocationType Is Nothing Then mLocationType = New RnD.BusinessLayer.EF.Location.LocationType(Me.Session)
                Return mLocationType
            End Get
        End Property

        ''' <summary>
        ''' Each of these lazy properties builds its service once, on first access, with this
        ''' instance's session. Later calls reuse that service.
        ''' </summary>
        Private ReadOnly Property Layouts As IFormulationAssignedLayouts
            Get
                If mLayouts Is Nothing Then mLayouts = New FormulationAssignedLayouts(Me.Session)
                Return mLayouts
            End Get
        End Property

        Private ReadOnly Property Parameters As IFormulationMaterialParameters
            Get
                If mParameters Is Nothing Then mParameters = New FormulationMaterialParameters(Me.Session)
                Return mParameters
            End Get
        End Property

        Private ReadOnly Property CalculatedParameters As IFormulationMaterialCalculatedParameters
            Get
                If mCalculatedParameters Is Nothing Then mCalculatedParameters = New FormulationMaterialCalculatedParameters(Me.Session)
                Return mCalculatedParameters
            End Get
        End Property

        Private ReadOnly Property Specification As ISpecification
            Get
                ' The container is built only on the first access. The specification service it
                ' returns is then cached in mSpecification.
                If mSpecification Is Nothing Then
                    Dim ioc = New RnD.BusinessLayer.EF.Factory.BelmebexIoCContainer(Me.Session)
                    mSpecification = ioc.Instance.Specification
                End If
                Return mSpecification
            End Get
        End Property

        ''' <summary>
        ''' Resolved once per instance through the Belmebex IoC container, like the other Belmebex
        ''' services here.
        ''' </summary>
        Private ReadOnly Property BillOfMaterialExplosion As IBillOfMaterialExplosion
            Get
                If mBillofMaterialExplosion Is Nothing Then
                    Dim ioc = New RnD.BusinessLayer.EF.Factory.BelmebexIoCContainer(Me.Session)
                    mBillofMaterialExplosion = ioc.Instance.BillOfMaterialExplosion
                End If
                Return mBillofMaterialExplosion
            End Get
        End Property

        ''' <summary>
        ''' Built through its own container instance on first access, in the same way as
        ''' Specification and BillOfMaterialExplosion.
        ''' </summary>
        Private ReadOnly Property PPSG As ISpecificationPPSG
            Get
                If mPPSG Is Nothing Then
                    Dim ioc = New RnD.BusinessLayer.EF.Factory.BelmebexIoCContainer(Me.Session)
                    mPPSG = ioc.Instance.SpecPPSG
                End If
                Return mPPSG
            End Get
        End Property

        Private ReadOnly Property BoM As IBillOfMaterial
            Get
                If mBillOfMaterial Is Nothing Then
                    Dim ioc = New RnD.BusinessLayer.EF.Factory.BelmebexIoCContainer(Me.Session)
                    mBillOfMaterial = ioc.Instance.BillOfMaterial
                End If
                Return mBillOfMaterial
            End Get
        End Property

        Private ReadOnly Property MaterialComponents As IFormulationMaterialComponents
            Get
                If mComponents Is Nothing Then
                    mComponents = New FormulationMaterialComponents(Me.Session)
                End If
                Return mComponents
            End Get
        End Property

        Private ReadOnly Property MaterialAttributes As IFormulationMaterialAttributes
            Get
                If mMaterialAttributes Is Nothing Then
                    mMaterialAttributes = New FormulationMaterialAttributes(Me.Session)
                End If
                Return mMaterialAttributes
            End Get
        End Property

        Private ReadOnly Property MaterialPrices As IFormulationPrices
            Get
                If mMaterialPrices Is Nothing Then
                    mMaterialPrices = New FormulationPrices(Me.Session)
                End If
                Return mMaterialPrices
            End Get
        End Property

        Private ReadOnly Property BomHeader As IFormulationBomHeader
            Get
                If mBomHeader Is Nothing Then
                    mBomHeader = New FormulationBomHeader(Me.Session)
                End If
                Return mBomHeader
            End Get
        End Property

        Private ReadOnly Property CalculationsHelper As FwbCalculationsHelper
            Get
                ' Unlike the other services here, the calculations helper is created without the
                ' session.
                If mCalculationsHelper Is Nothing Then mCalculationsHelper = New FwbCalculationsHelper()

                Return mCalculationsHelper
            End Get
        End Property

        Private ReadOnly Property ValueFormatter As ValueFormatter
            Get
                If mValueFormatter Is Nothing Then
                    mValueFormatter = New ValueFormatter(Me.Session)
                End If
                Return mValueFormatter
            End Get
        End Property

        'Public Methods
        Public Function CreateMaterial(ByVal aRequestId As Decimal, ByVal aSpecificationId As Decimal, ByVal aSpecVersion As Decimal,
                                       ByVal aCurrentLayout As FormulationLayoutDTO,
                                       Optional ByVal aBomHeader As BillOfMaterialHeaderDTO = Nothing,
                                       Optional ByVal aFormulationBomHeader As FormulationBomHeaderDTO = Nothing,
                                       Optional ByVal aSyncMaterial As FormulationMaterialDTO = Nothing) As FormulationMaterialDTO _
                            Implements IFormulationMaterials.CreateMaterial

            ' The specification is loaded once and reused by both branches: as the explosion
            ' source, or for the flat material's fields.
            Dim spec = GetSpecification(aSpecificationId, aSpecVersion)

            Dim lBomHeader As BillOfMaterialHeaderDTO = aBomHeader
            ' A header supplied by the caller wins. Otherwise a lookup is attempted, which may
            ' still leave lBomHeader as Nothing.
            If lBomHeader Is Nothing Then
                lBomHeader = TryGetBomHeaderForSpec(spec, aFormulationBomHeader)
            End If

            ' Explosion needs both a header and actual BOM items. A header whose BOM is empty
            ' still produces the flat, single-level material in the Else branch.
            If lBomHeader IsNot Nothing AndAlso BomHeaderHasBomItems(aSpecificationId, aSpecVersion) Then
                Dim bomExplosionKey As BillOfMaterialExplosionParametersDTO = CreateBomExplosionParameters(spec, lBomHeader)

                ' The formulation BOM header is only resolved on the explosion path. The flat path
                ' passes aFormulationBomHeader through exactly as received, which may be Nothing.
                If aFormulationBomHeader Is Nothing Then
                    aFormulationBomHeader = GetFormulationBomHeader(aRequestId, lBomHeader)
                End If

                Return BuildFormulation(aRequestId, bomExplosionKey, aCurrentLayout, aFormulationBomHeader, aSyncMaterial)
            Else
                ' The flat material has no children. It carries only the specification's identity,
                ' version, description and value, plus the request id.
                Dim createdMaterial As New FormulationMaterialDTO
                createdMaterial.Specification = spec.SP
                createdMaterial.SpecificationVersion = spec.SP_VERSION
                createdMaterial.Description = spec.DESCRIPTION
                createdMaterial.MaterialValue = spec.SP_VALUE
                createdMaterial.Request = aRequestId
                Return LoadDataForFormulationMaterial(createdMaterial, aCurrentLayout, aFormulationBomHeader, aSyncMaterial)
            End If
        End Function

        Public Function CreateMaterial(ByVal aRequest As RequestFullDTO, ByVal aSpecificationId As Decimal, ByVal aSpecVersion As Decimal, ByVal aBomHeader As BillOfMaterialHeaderDTO,
                                       Optional ByVal aParentMaterialId As Decimal = -1) As FormulationMaterialDTO Implements IFormulationMaterials.CreateMaterial

            ' The request's FormulaWorkbench is created if it is missing, so the code below can
            ' read and set its FormulationBomHeader without a null check.
            If aRequest.FormulaWorkbench Is Nothing Then
                aRequest.FormulaWorkbench = New FormulaWorkbenchDTO
            End If

            Dim specAdByBoMHeader As BillOfMaterialHeaderDTO = aBomHeader
            Dim spec = GetSpecification(aSpecificationId, aSpecVersion)
            ' The header lookup reuses any formulation BOM header already on the request.
            If specAdByBoMHeader Is Nothing Then
                specAdByBoMHeader = TryGetBomHeaderForSpec(spec, aRequest.FormulaWorkbench.FormulationBomHeader)
            End If

            If specAdByBoMHeader IsNot Nothing Then
                ' Location and formulation header are initialised only when the request has no
                ' formulation header yet, so an existing one is never overwritten here.
                If aRequest.FormulaWorkbench.FormulationBomHeader Is Nothing Then
                    InitializeLocationAndFormulationHeader(aRequest, specAdByBoMHeader)
                End If
            End If

            ' The same rule as the other overload applies: explosion happens only when a header
            ' exists and the specification has BOM items.
            If specAdByBoMHeader IsNot Nothing AndAlso BomHeaderHasBomItems(aSpecificationId, aSpecVersion) Then
                Dim bomExplosionKey As BillOfMaterialExplosionParametersDTO = CreateBomExplosionParameters(spec, specAdByBoMHeader)
                Return BuildFormulation(aRequest, bomExplosionKey, aParentMaterialId)
            Else
                Dim createdMaterial As New FormulationMaterialDTO
                createdMaterial.Specification = spec.SP
                createdMaterial.SpecificationVersion = spec.SP_VERSION
                createdMaterial.Description = spec.DESCRIPTION
                createdMaterial.MaterialValue = spec.SP_VALUE
                ' The request must already have an ID, because .Value on an empty nullable throws
                ' InvalidOperationException.
                createdMaterial.Request = aRequest.ID.Value
                Return LoadDataForFormulationMaterial(aRequest, createdMaterial, aParentMaterialId)
            End If
        End Function

        Public Function GetRolledupComponentsReferenceList(aMaterial As FormulationMaterialDTO) As List(Of RolledupComponentsListHelperDTO) _
                            Implements IFormulationMaterials.GetRolledupComponentsReferenceList

            ' The helper fills this list in place. The list starts empty, so its contents come
            ' only from aMaterial's tree.
            Dim result As New List(Of RolledupComponentsListHelperDTO)

            CalculationsHelper.GenerateRolledUpComponentsListIdentifiers(aMaterial, result, True)

            Return result
        End Function

        Public Function GetCalculationResults(ByVal aMaterial As FormulationMaterialDTO,
                                              ByVal aGetResultsFor As CalculationsFor,
                                              ByVal aReferenceRolledupComponentsList As List(Of RolledupComponentsListHelperDTO),
                                              Optional ByVal aSkipForMaterials As List(Of Decimal) = Nothing) _
                 As FwbCalculationsResultsDTO Implements IFormulationMaterials.GetCalculationResults

            Dim calculationsResult As FwbCalculationsResultsDTO = New FwbCalculationsResultsDTO

            ' For ALL, the helper's DTO replaces the empty one. Every other case fills just one
            ' property of the new DTO and leaves the rest unset. An enum value matched by no case
            ' returns the empty DTO.
            Select Case aGetResultsFor
                Case CalculationsFor.ALL
                    calculationsResult = Me.CalculationsHelper.GetAllResults(aMaterial, aReferenceRolledupComponentsList, aSkipForMaterials)
                Case CalculationsFor.PARAMETERS
                    calculationsResult.ParametersResults = Me.CalculationsHelper.GetResultsForParameters(aMaterial, aSkipForMaterials)
                Case CalculationsFor.PRICES
                    calculationsResult.PricesResults = Me.CalculationsHelper.GetResultsForPrices(aMaterial, aSkipForMaterials)
                Case CalculationsFor.CALCULATEDPARAMETERS
                    calculationsResult.CalculatedParametersResults = Me.CalculationsHelper.GetResultsForCalculatedParameters(aMaterial, aSkipForMaterials)
                Case CalculationsFor.ROLLEDUPCOMPONENTS
                    calculationsResult.RolledupComponentsResults = Me.CalculationsHelper.GetResultsForRolledupComponents(aMaterial, aReferenceRolledupComponentsList, aSkipForMaterials)
            End Select

            Return calculationsResult
        End Function

        Public Function BuildFormulation(aRequest As RequestFullDTO, aBillOfMaterialKey As BillOfMaterialExplosionParametersDTO,
                                         Optional ByVal aParentMaterialId As Decimal = -1) As FormulationMaterialDTO _
                Implements IFormulationMaterials.BuildFormulation

            If aRequest.FormulaWorkbench Is Nothing Then
                aRequest.FormulaWorkbench = New FormulaWorkbenchDTO
            End If

            ' A missing formulation material, or one whose MaterialUniqueID is below 1, gets a
            ' fresh formulation header built from the explosion key. The key's Location,
            ' Alternative and BomUsage are read with .Value, so they must be set. A material with
            ' a unique id of 1 or more keeps the header it already has.
            If aRequest.FormulaWorkbench.FormulationMaterial Is Nothing OrElse aRequest.FormulaWorkbench.FormulationMaterial.MaterialUniqueID < 1 Then
                aRequest.FormulaWorkbench.FormulationBomHeader = New FormulationBomHeaderDTO With {
                .Request = aRequest.ID.Value,
                .Location = aBillOfMaterialKey.Location.Value,
                .Alternative = aBillOfMaterialKey.Alternative.Value,
                .BomUsage = aBillOfMaterialKey.BomUsage.Value
                }
            End If

            ' The third argument is True here but False in the other BuildFormulation overload.
            ' Both overloads use a new FwbQuantityCalculationStrategy on this session.
            Dim billOfMaterialExplosion As RnD.BusinessLayer.Interfaces.Model.BillOfMaterialExplosionItemDTO = Me.BillOfMaterialExplosion.Explode(aBillOfMaterialKey, New FwbQuantityCalculationStrategy(Me.Session), True)

            ' A base quantity on the key overrides the quantity that the explosion returned for
            ' the root item.
            If billOfMaterialExplosion IsNot Nothing AndAlso aBillOfMaterialKey IsNot Nothing AndAlso aBillOfMaterialKey.BaseQuantity.HasValue Then
                If aBillOfMaterialKey.BaseQuantity.HasValue Then
                    billOfMaterialExplosion.Quantity = aBillOfMaterialKey.BaseQuantity.Value
                End If
            End If

            Dim result As FormulationMaterialDTO = Nothing

            If billOfMaterialExplosion IsNot Nothing Then

                ' Calculations are suspended while the hierarchy is built, so that items are not
                ' recalculated one by one as they are added.
                Me.QuantityCalculator.SuspendCalculations()

                Dim itemCount = GetItemsCount(billOfMaterialExplosion)

                ' One sequence value is reserved per item in the exploded tree, root included. The
                ' start of that range seeds the root DTO and the hierarchy build.
                Dim sequence As Decimal = MyBase.SequenceGenerator.GetSequenceRange(Of RnD.Model.EF.RndvFmMat)(itemCount)

                ' The key's item number is copied to the root only when the explosion left the
                ' root's ItemNumber at 0. A nonzero number from the explosion is kept.
                If aBillOfMaterialKey.ItemNumber.HasValue Then
                    If billOfMaterialExplosion.ItemNumber = 0 Then billOfMaterialExplosion.ItemNumber = Convert.ToDecimal(aBillOfMaterialKey.ItemNumber, CultureInfo.InvariantCulture)
                End If
                result = New FormulationMaterialDTO(aRequest.ID.Value, billOfMaterialExplosion, sequence, Nothing, Me.QuantityCalculator)

                Me.BuildMaterialHierarchy(result, billOfMaterialExplosion, aRequest.ID.Value, sequence)

                ' Loading and calculation for the new material get the request, the parent id and
                ' the raw explosion, in addition to the built hierarchy.
                LoadDataForNewMaterialDoCalculations(aRequest, result, aParentMaterialId, billOfMaterialExplosion)
            End If

            Return result
        End Function

        Public Function BuildFormulation(ByVal aRequestId As Decimal, aBillOfMaterialKey As BillOfMaterialExplosionParametersDTO, aCurrentLayout As FormulationLayoutDTO,
                                         Optional aFormulationBomHeader As FormulationBomHeaderDTO = Nothing,
                                         Optional ByVal aSyncMaterial As FormulationMaterialDTO = Nothing) _
                 As FormulationMaterialDTO Implements IFormulationMaterials.BuildFormulation

            Dim result As FormulationMaterialDTO = Nothing
            Dim quantityCalculationStrategy = New FwbQuantityCalculationStrategy(Me.Session)
            ' Explodes with False as the final argument, in contrast to the True used by the
            ' request-based overload above.
            Dim billOfMaterialExplosion As RnD.BusinessLayer.Interfaces.Model.BillOfMaterialExplosionItemDTO = Me.BillOfMaterialExplosion.Explode(aBillOfMaterialKey, quantityCalculationStrategy, False)

            ' If the key has a base quantity, it replaces the root's exploded quantity, as in the
            ' other overload.
            If aBillOfMaterialKey IsNot Nothing AndAlso billOfMaterialExplosion IsNot Nothing Then
                If aBillOfMaterialKey.BaseQuantity.HasValue Then
                    If aBillOfMaterialKey.BaseQuantity.HasValue Then
                        billOfMaterialExplosion.Quantity = aBillOfMaterialKey.BaseQuantity.Value
                    End If
                End If
            End If

            ' If the explosion returned Nothing, no hierarchy is built and result stays Nothing
            ' when it reaches LoadAllData.
            If billOfMaterialExplosion IsNot Nothing Then
                Dim itemCount = GetItemsCount(billOfMaterialExplosion)
                ' The sequence range is reserved before calculations are suspended. This is the
                ' reverse of the other overload, where suspension comes first.
                Dim sequence As Decimal = MyBase.SequenceGenerator.GetSequenceRange(Of RnD.Model.EF.RndvFmMat)(itemCount)

                Me.QuantityCalculator.SuspendCalculations()

                result = New FormulationMaterialDTO(aRequestId, billOfMaterialExplosion, sequence, Nothing, Me.QuantityCalculator)
                Me.BuildMaterialHierarchy(result, billOfMaterialExplosion, aRequestId, sequence)

                ' Calculations are resumed here, once the whole hierarchy is in place.
                Me.QuantityCalculator.ResumeCalculations()
            End If

            Dim lFormulationBomHeader As FormulationBomHeaderDTO
            ' A caller-supplied formulation header is used as-is. Otherwise one is built from the
            ' key's location, alternative and BOM usage, converted to Decimal with the invariant
            ' culture.
            If aFormulationBomHeader IsNot Nothing Then
                lFormulationBomHeader = aFormulationBomHeader
            Else
                lFormulationBomHeader = New FormulationBomHeaderDTO With {
                .Request = aRequestId,
                .Location = Convert.ToDecimal(aBillOfMaterialKey.Location, CultureInfo.InvariantCulture),
                .Alternative = Convert.ToDecimal(aBillOfMaterialKey.Alternative, CultureInfo.InvariantCulture),
                .BomUsage = Convert.ToDecimal(aBillOfMaterialKey.BomUsage, CultureInfo.InvariantCulture)
                }
            End If

            ' The header, the explosion and aSyncMaterial all reach the loader together with the
            ' result.
            LoadAllData(result, aCurrentLayout, lFormulationBomHeader, billOfMaterialExplosion, aSyncMaterial)

            Return result
        End Function

        ''' <summary>
        ''' Counts the given item plus all of its descendants, by recursion over Items. For example,
        ''' a root with two children, one of which has three children of its own, gives 1 + 1 + (1 +
        ''' 3) = 6. A leaf returns 1.
        ''' </summary>
        Private Function GetItemsCount(ByVal aBillOfMaterialExplosionItem As BillOfMaterialExplosionItemDTO) As Decimal
            Dim result As Decimal = 1
            For Each lExplosionItem In aBillOfMaterialExplosionItem.Items
                result += GetItemsCount(lExplosionItem)
            Next
            Return result
        End Function
    End Class
End Namespace
