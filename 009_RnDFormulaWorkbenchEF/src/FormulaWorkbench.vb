' Saves, loads, copies and recalculates the formula workbench of a request by handing each part to
' a helper for the BOM header, materials, components, layouts or favorites; each helper is created
' on first use and shares this object's Session. Update recalculates the new request and then
' saves the BOM header, materials, layouts and favorites by comparing new and old DTOs, while
' GetFull and Copy build a FormulaWorkbenchDTO from the same helpers.
' UpdateInfoFieldCalculationFormulas finds changed info fields that calculation formulas refer to
' and, when the request carries no workbench, loads one, recalculates and detaches it again.
' HandleMaterialsDataAfterBuilderSave checks the flat material list saved by the builder, makes
' sure a BOM header exists, rebuilds the hierarchy, then recalculates, resequences and saves.
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Contracts
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Session
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utils
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger

Public Class FormulaWorkbench
    Inherits EF.Factory.FWBBusinessObject
    Implements IFormulaWorkbench
    ''' <summary>
    ''' Backing fields for the helper objects; each stays Nothing until its property is first read,
    ''' then that instance is reused for the life of this object.
    ''' </summary>
    Private mFormulationFavorites As IFormulationFavorites
    Private mFormulationMaterials As IFormulationMaterials
    Private mFormulationComponents As IFormulationMaterialComponents
    Private mFormulationAssignedLayouts As IFormulationAssignedLayouts
    Private mFormulationPrices As IFormulationPrices
    Private mFormulationBomHeader As IFormulationBomHeader
    Private Shared ReadOnly Log As LorriVio.Logger.ILog = LogManager.GetLogger(GetType(EF.FormulaWorkbench))
    ''' <summary>
    ''' The session is handed to the base class, and every helper created below is built from the
    ''' same Session.
    ''' </summary>
    Public Sub New(aSession As Global.RnD.BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub
    ''' <summary>
    ''' Creates the materials helper on first access; the properties below follow the same
    ''' create-once pattern for the other helpers.
    ''' </summary>
    Private ReadOnly Property FormulationMaterials As IFormulationMaterials
        Get
            If mFormulationMaterials Is Nothing Then
                mFormulationMaterials = New Formulation.FormulationMaterials(Session)
            End If
            Return mFormulationMaterials
        End Get
    End Property

    Private ReadOnly Property FormulationComponents As IFormulationMaterialComponents
        Get
            If mFormulationComponents Is Nothing Then
                mFormulationComponents = New FormulationMaterialComponents(Session)
            End If
            Return mFormulationComponents
        End Get
    End Property

    Private ReadOnly Property FormulationAssignedLayouts As IFormulationAssignedLayouts
        Get
            If mFormulationAssignedLayouts Is Nothing Then
                mFormulationAssignedLayouts = New FormulationAssignedLayouts(Session)
            End If
            Return mFormulationAssignedLayouts
        End Get
    End Property

    Private ReadOnly Property FormulationFavorites As IFormulationFavorites
        Get
            If mFormulationFavorites Is Nothing Then
                mFormulationFavorites = New Formulation.FormulationFavorites(Session)
            End If
            Return mFormulationFavorites
        End Get
    End Property

    Private ReadOnly Property FormulationPrices As IFormulationPrices
        Get
            If mFormulationPrices Is Nothing Then
                mFormulationPrices = New FormulationPrices(Session)
            End If
            Return mFormulationPrices
        End Get
    End Property

    Private ReadOnly Property FormulationBomHeader As IFormulationBomHeader
        Get
            If mFormulationBomHeader Is Nothing Then
                mFormulationBomHeader = New FormulationBomHeader(Session)
            End If
            Return mFormulationBomHeader
        End Get
    End Property

    ''' <summary>
    ''' The optional old request may be Nothing; the old workbench parts are then passed as Nothing
    ''' to each helper. A request without a workbench is skipped entirely.
    ''' </summary>
    Public Sub Update(<NotNull> aNewRequest As RequestFullDTO, aOldRequest As RequestFullDTO, Optional aRecalculate As Boolean = True) Implements IFormulaWorkbench.Update
        Dim lNewFormulaWorkbench = aNewRequest?.FormulaWorkbench
        Dim lOldFormulaWorkbench = aOldRequest?.FormulaWorkbench

        If lNewFormulaWorkbench IsNot Nothing Then

            ' Calculations run on the new request before any save call, so the saves below work on
            ' the recalculated DTOs; with aRecalculate False the DTOs are saved as given.
            If aRecalculate Then
                FormulationMaterials.TriggerCalculations(aNewRequest, CalculationsFor.All, True, Nothing)
            End If
            FormulationBomHeader.SaveOrUpdate(lNewFormulaWorkbench.FormulationBomHeader)

            'Materials Save-Update-Delete
            FormulationMaterials.UpdateMaterials(lNewFormulaWorkbench.RequestId, lNewFormulaWorkbench.FormulationMaterial, lOldFormulaWorkbench?.FormulationMaterial)

            'Layout data
            If lNewFormulaWorkbench.FormulationGridLayouts IsNot Nothing Then
                ' Layouts are only updated when the new workbench has a layout list; when it is
                ' Nothing this call is skipped entirely.
                FormulationAssignedLayouts.UpdateFormulationLayout(aNewRequest.ID, Nothing, lNewFormulaWorkbench.FormulationGridLayouts, lOldFormulaWorkbench?.FormulationGridLayouts, False)
            End If

            'Favorites
            FormulationFavorites.UpdateFormulationFavorites(aNewRequest.ID, lNewFormulaWorkbench.FormulationFavorites, lOldFormulaWorkbench?.FormulationFavorites)
        End If
    End Sub

    ''' <summary>
    ''' Unlike Update, this reads aRequest.ID.Value, so the request must be non-null and have an ID.
    ''' Calculations run first, then the calculated parameters of the material tree are saved.
    ''' </summary>
    Public Sub UpdateCalculations(aRequest As RequestFullDTO) Implements IFormulaWorkbench.UpdateCalculations
        If aRequest.FormulaWorkbench IsNot Nothing Then
            FormulationMaterials.TriggerCalculations(aRequest, CalculationsFor.All, True, Nothing)
            FormulationMaterials.UpdateCalculatedParameters(aRequest.ID.Value, aRequest.FormulaWorkbench.FormulationMaterial)
        End If
    End Sub

    ''' <summary>
    ''' Marks the request dirty only when an info field changed and its formula text appears in a
    ''' default or operational calculation formula; a recalculation then follows only if the request
    ''' carries no workbench.
    ''' </summary>
    Public Sub UpdateInfoFieldCalculationFormulas(aRequest As RequestFullDTO, aOldInfoCardDTOs As List(Of InfoCardFullDTO)) Implements IFormulaWorkbench.UpdateInfoFieldCalculationFormulas
        Dim lIsDirty As Boolean = False

        If aRequest IsNot Nothing AndAlso aRequest.HasFormulaWorkbench Then
            ' With no old cards, every info field is compared against Nothing.
            aOldInfoCardDTOs = If(aOldInfoCardDTOs, New List(Of InfoCardFullDTO))
            ' Only the layout of type FormulationCalculations is used; its default calculation
            ' formulas are one of the two sources searched below.
            Dim lFormulationLayout = FormulationAssignedLayouts.GetAssignedFormulationLayouts(aRequest.ID).FirstOrDefault(Function(x) x.LayoutType = LayoutType.FormulationCalculations)
            If lFormulationLayout Is Nothing Then
                Log.Warn($"Request {aRequest.ID} is configured to have FWB, but has no layouts defined. 
                           Make sure that RT {aRequest.TemplateId} version {aRequest.TemplateVersion} has FWB layouts assigned")
                ' Without that layout the method returns at once, so no recalculation can happen
                ' even when info fields changed.
                Exit Sub
            End If

            Dim lFormulationLayoutDetailFormulas =
                    lFormulationLayout.DefaultCalculationFormulas _
                    .Where(Function(x) Not String.IsNullOrEmpty(x.CalculationFormula)).ToList
            ' Operational formulas stored for this request, with empty ones dropped and duplicates
            ' removed so each formula text is searched once.
            Dim lCalculationFormulas = (From x In Session.Context.RndvFmCPs
                               Where x.RQ = aRequest.ID.Value AndAlso Not String.IsNullOrEmpty(x.FORMULA)
                                   Select x.FORMULA).Distinct.ToList

            For Each ic In aRequest.InfoCards
                ' Old cards are matched by both ID and node number, so the same card at two nodes
                ' is compared with its own counterpart.
                Dim lOldIc = aOldInfoCardDTOs.FirstOrDefault(Function(aIc) aIc.ID.Value = ic.ID.Value AndAlso aIc.InfoCardNodeNumber.Value = ic.InfoCardNodeNumber.Value)
                For Each lNewInfoField In ic.InfoFields
                    Dim lOldInfoField = lOldIc?.InfoFields.FirstOrDefault(Function(aIi) aIi.Identifier = lNewInfoField.Identifier)
                    If CheckInfoFieldIsDirty(lNewInfoField, lOldInfoField) Then
                        ' The dirty check runs first, so the formula text is only built for fields
                        ' that changed.
                        Dim lInfoFieldFormula = GetInfoFieldDisplayTextInFormula(lNewInfoField, ic)
                        If InfoFieldIsUsedInCalculations(lInfoFieldFormula, lFormulationLayoutDetailFormulas, lCalculationFormulas) Then
                            lIsDirty = True
                        End If
                    End If
                Next
            Next
        End If

        ' When the request already holds a workbench nothing is recalculated here. Otherwise the
        ' full workbench is loaded, recalculated and saved, then set back to Nothing so the
        ' caller's request keeps its original shape.
        If lIsDirty AndAlso aRequest.FormulaWorkbench Is Nothing Then
            aRequest.FormulaWorkbench = GetFull(aRequest.ID)
            UpdateCalculations(aRequest)
            aRequest.FormulaWorkbench = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Builds the destination workbench from the source request's parts. Components are read last
    ''' because they are derived from the copied material tree.
    ''' </summary>
    Public Function Copy(aSourceRequestId As Decimal, aDestinationRequestId As Decimal) As FormulaWorkbenchDTO Implements IFormulaWorkbench.Copy
        Dim lFormulationWorkbench As New FormulaWorkbenchDTO()

        lFormulationWorkbench.RequestId = aDestinationRequestId

        'Bom Header
        lFormulationWorkbench.FormulationBomHeader = FormulationBomHeader.CopyBomHeader(aSourceRequestId, aDestinationRequestId)

        'Materials
        lFormulationWorkbench.FormulationMaterial = FormulationMaterials.CopyFormulationMaterial(aSourceRequestId, aDestinationRequestId)

        'Layout data
        lFormulationWorkbench.FormulationGridLayouts = FormulationAssignedLayouts.CopyFormulationAssignedLayouts(aSourceRequestId, aDestinationRequestId, False)

        'Favorites
        lFormulationWorkbench.FormulationFavorites = FormulationFavorites.CopyFavorites(aSourceRequestId, aDestinationRequestId)

        'Components
        lFormulationWorkbench.FormulationComponentDetails = FormulationComponents.GetAllComponentDetails(lFormulationWorkbench.FormulationMaterial)

        Return lFormulationWorkbench

    End Function

    ''' <summary>
    ''' Components are loaded after materials because GetAllComponentDetails takes the loaded
    ''' material tree as input.
    ''' </summary>
    Public Function GetFull(aRequestId As Decimal) As FormulaWorkbenchDTO Implements IFormulaWorkbench.GetFull
        Dim lFormulationWorkbench As New FormulaWorkbenchDTO()

        lFormulationWorkbench.RequestId = aRequestId

        'Bom Header
        lFormulationWorkbench.FormulationBomHeader = FormulationBomHeader.GetFormulationBomHeader(aRequestId)

        'Materials
        lFormulationWorkbench.FormulationMaterial = FormulationMaterials.GetFormulationMaterials(aRequestId)

        'Components
        lFormulationWorkbench.FormulationComponentDetails = FormulationComponents.GetAllComponentDetails(lFormulationWorkbench.FormulationMaterial)

        'Layout data
        lFormulationWorkbench.FormulationGridLayouts = FormulationAssignedLayouts.GetAssignedFormulationLayouts(aRequestId)

        'Favorites
        lFormulationWorkbench.FormulationFavorites = FormulationFavorites.GetFormulationFavorites(aRequestId)

        'Return
        Return lFormulationWorkbench
    End Function

    ''' <summary>
    ''' Builds a minimal request holding only the ID and an empty workbench, so the calculation
    ''' below runs on data read back from storage.
    ''' </summary>
    Public Sub HandleMaterialsDataAfterBuilderSave(aRequestId As Decimal, aAddedMaterials As List(Of Decimal)) Implements IFormulaWorkbench.HandleMaterialsDataAfterBuilderSave
        Dim lRequest As New RequestFullDTO
        Dim lFormulaWorkbench = New FormulaWorkbenchDTO()
        lRequest.ID = aRequestId
        lRequest.FormulaWorkbench = lFormulaWorkbench

        Dim lMaterials As List(Of FormulationMaterialDTO) = FormulationMaterials.GetFormulationMaterialsFlat(aRequestId)
        ' Throws before anything is saved if the builder's result breaks the parent/child
        ' structure.
        If Not ValidateDataBeforeBuilderAfterSave(lMaterials) Then
            Throw New BusinessException($"The Materials from request {aRequestId} are not valid, breaking the execution of after builder save.")
        End If

        Dim lBomHeader = FormulationBomHeader.GetFormulationBomHeader(aRequestId)
        ' Validation requires exactly one root, so the material list is never empty here; a header
        ' is only created when none is stored.
        If lBomHeader Is Nothing AndAlso lMaterials.Count > 0 Then
            'Get BomHeader of a Sp from the request or create default one
            Dim lMaterial As FormulationMaterialDTO = lMaterials.FirstOrDefault(Function(x) x.Level = 0)
            If lMaterial Is Nothing Then
                Throw New BusinessException($"Cannot find root material of Formula Workbench with id {aRequestId}")
            End If
            ' A root tied to a specification takes its BOM header from that specification;
            ' otherwise a default header is built with alternative 1, usage 1 and location 0.
            If lMaterial.Specification > 0 Then
                Dim lSp = Session.Context.RndvSp.FindFast(Session.Context, lMaterial.Specification, lMaterial.SpecificationVersion)
                lBomHeader = FormulationMaterials.GetFormulationBomHeader(aRequestId, FormulationMaterials.TryGetBomHeaderForSpec(lSp, Nothing))
            Else
                lBomHeader = New FormulationBomHeaderDTO() With {
                    .Request = aRequestId,
                    .Alternative = 1D,
                    .BomUsage = 1D,
                    .Location = 0D
                   }
            End If
            FormulationBomHeader.SaveOrUpdate(lBomHeader)
        End If

        'Add Bom Data for the latest added materials
        If aAddedMaterials.Count > 0 Then
            Dim lAddedMaterials = New List(Of FormulationMaterialDTO)
            Dim lOldMaterials = New List(Of FormulationMaterialDTO)
            ' Splits the flat list by whether the builder reported the material's unique ID as
            ' newly added.
            For Each lMaterial In lMaterials
                If aAddedMaterials.Contains(lMaterial.MaterialUniqueID) Then
                    lAddedMaterials.Add(lMaterial)
                Else
                    lOldMaterials.Add(lMaterial)
                End If
            Next

            ' A mismatch is only logged: if the builder reports 3 IDs but 2 are found, the error
            ' is logged and the 2 found materials are processed.
            If lAddedMaterials.Count <> aAddedMaterials.Count Then
                Log.Error($"The list of added materials marked by the builder differs from the list of materials fetched from the database for request {aRequestId}!")
            End If

            ' Loads the remaining data only for the added materials, using the BOM header chosen
            ' above.
            FormulationMaterials.LoadAllDataPartial(aRequestId, lAddedMaterials, lBomHeader, Nothing)
            For Each lAddedMaterial In lAddedMaterials
                ' An added material is synchronized with the first existing material that has the
                ' same specification and version; added materials with no such match are left as
                ' loaded.
                Dim lOldMaterial As FormulationMaterialDTO = lOldMaterials.FirstOrDefault(Function(x) x.Specification = lAddedMaterial.Specification AndAlso x.SpecificationVersion = lAddedMaterial.SpecificationVersion)
                If lOldMaterial IsNot Nothing Then
                    FormulationMaterials.SynchronizeMaterialDefinitions(lOldMaterial, lAddedMaterial, lBomHeader)
                End If
            Next
        End If

        Dim lRoot = lMaterials.FirstOrDefault(Function(x) x.Level = 0)
        If lRoot Is Nothing Then
            Throw New BusinessException($"Cannot find root material of Formula Workbench with id {aRequestId}")
        End If

        'Build material hierarchy
        FormulationMaterials.BuildMaterialHierarchy(lRoot, lMaterials, False)

        With lRequest.FormulaWorkbench
            .FormulationBomHeader = lBomHeader
            .FormulationMaterial = lRoot
            .FormulationGridLayouts = FormulationAssignedLayouts.GetAssignedFormulationLayouts(aRequestId)
        End With

        ' Info cards are cleared, so the calculation runs without info card data.
        lRequest.InfoCards = Nothing
        FormulationMaterials.TriggerCalculations(lRequest, CalculationsFor.All, True, Nothing)
        ' Order is resequenced after the calculation and before saving; Nothing is passed as the
        ' old tree, so the save has no earlier state to compare with.
        FormulationMaterials.ResequenceOrder(lRequest.FormulaWorkbench.FormulationMaterial)
        FormulationMaterials.UpdateMaterials(aRequestId, lRoot, Nothing)
    End Sub


    ''' <summary>
    ''' Saves only the material tree; header, layouts and favorites are not touched, and no
    ''' recalculation runs.
    ''' </summary>
    Public Sub UpdateMaterials(<NotNull> aNewRequest As RequestFullDTO, <NotNull> aOldRequest As RequestFullDTO) Implements IFormulaWorkbench.UpdateMaterials
        Dim lNewFormulaWorkbench = aNewRequest?.FormulaWorkbench
        Dim lOldFormulaWorkbench = aOldRequest?.FormulaWorkbench

        'Materials Save-Update-Delete
        If lNewFormulaWorkbench IsNot Nothing Then
            FormulationMaterials.UpdateMaterials(lNewFormulaWorkbench.RequestId, lNewFormulaWorkbench.FormulationMaterial, lOldFormulaWorkbench?.FormulationMaterial)
        End If

    End Sub

#Region "Helpers"
    ''' <summary>
    ''' Example: A(id 1, parent 0), B(id 2, parent 1), C(id 3, parent 9) gives one root and no zero
    ''' IDs, but the walk from A reaches 2 materials, not 3, so the result is False.
    ''' </summary>
    Private Function ValidateDataBeforeBuilderAfterSave(aMaterials As List(Of FormulationMaterialDTO)) As Boolean
        'Checks if structure of materials was respected after builder save.
        'The Builder updates only the materials modified in it.
        Dim lRoot = aMaterials.Where(Function(x) x.ParentUniqueId = 0).ToList
        If lRoot.Count <> 1 Then
            Return False
        ElseIf aMaterials.Any(Function(x) x.MaterialUniqueID = 0) Then
            'If the builder doesn't get a material id, the formulation cannot be built correctly with that material
            Return False
        Else
            ' Starts at 1 to count the root itself, then adds every descendant reachable from it.
            Dim lNoChildren = 1
            GetChildsCount(lRoot.First, aMaterials, lNoChildren)
            If lNoChildren <> aMaterials.Count Then
                'CHeck every material has the parent with same id, otherwise a material was modified outside NVision
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Walks the tree depth first, adding the number of direct children at each level to the shared
    ''' ByRef counter.
    ''' </summary>
    Private Sub GetChildsCount(aParent As FormulationMaterialDTO, aMaterials As List(Of FormulationMaterialDTO), ByRef aCount As Integer)
        Dim lChildren = aMaterials.Where(Function(x) x.ParentUniqueId = aParent.MaterialUniqueID).ToList
        aCount += lChildren.Count
        For Each lMaterial In lChildren
            GetChildsCount(lMaterial, aMaterials, aCount)
        Next
    End Sub

    'Return true if infofield is dirty
    Private Function CheckInfoFieldIsDirty(aNewInfoField As InfoFieldFullDTO, aOldInfoField As InfoFieldFullDTO) As Boolean
        ' Compares with the comparer set up for InfoFieldDTO; any reported difference, including
        ' one against a Nothing old field, counts as dirty.
        Dim lDifferences As List(Of Difference) = CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO)).Compare(aNewInfoField, aOldInfoField).Differences

        'If there are changes for that info card, it means the info field has changed as well
        If lDifferences.Any Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function GetInfoFieldDisplayTextInFormula(aInfoField As InfoFieldFullDTO, aInfoCard As InfoCardFullDTO) As String
        If aInfoCard IsNot Nothing Then
            ' The text has no closing parenthesis, so it matches a call whatever follows the
            ' identifier; card "Phys" and field "Density" give InfoFieldValue('Phys', 'Density'.
            Return "InfoFieldValue('" & aInfoCard.ShortDescription & "', '" & aInfoField.Identifier & "'"
        End If

        ' With no card there is no formula text to search for.
        Return Nothing
    End Function

    'Return true if the infofield is used in operational and/or default calculation formulas
    Private Function InfoFieldIsUsedInCalculations(aInfoFieldFormula As String,
                                                   aDefaultCalculationFormulas As List(Of FormulationLayoutDetailFormulaDTO),
                                                   aOperationalDistinctFormulas As List(Of String)) As Boolean

        ' Both the formula and the field text pass through GetStringWitoutEmptySpace before the
        ' substring test. Default formulas are checked first, and operational ones only when none
        ' of them match.
        Dim lDefaultFormulas = aDefaultCalculationFormulas.Where(Function(x) GetStringWitoutEmptySpace(x.CalculationFormula).Contains(GetStringWitoutEmptySpace(aInfoFieldFormula)))
        If lDefaultFormulas IsNot Nothing AndAlso lDefaultFormulas.Count > 0 Then
            Return True
        Else
            Dim lOperationalFormulas = aOperationalDistinctFormulas.Where(Function(x) GetStringWitoutEmptySpace(x).Contains(GetStringWitoutEmptySpace(aInfoFieldFormula)))
            If lOperationalFormulas IsNot Nothing AndAlso lOperationalFormulas.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
#End Region
End Class
