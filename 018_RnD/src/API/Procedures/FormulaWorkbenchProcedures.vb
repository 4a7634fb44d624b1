Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.Belmebex
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.FWB
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.ExtensionMethods

Namespace API.Procedures
    ''' <summary>
    ''' Converts the public model objects to their internal DTOs and forwards each edit to the FWB
    ''' business objects. After each edit it refreshes the affected wrappers and, if
    ''' AutoPersistChanges is set, saves the workbench.
    ''' </summary>
    Friend Class FormulaWorkbenchProcedures
        Inherits Procedure
        Implements IFormulaWorkbenchProcedures

        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        ''' <summary>
        ''' The flag is read from and written to the factory's FormulationMaterials object, so this
        ''' class keeps no state of its own. Every edit method below saves through
        ''' UpdateFormulaWorkbench only while it is True.
        ''' </summary>
        Public Property AutoPersistChanges As Boolean Implements IFormulaWorkbenchProcedures.AutoPersistChanges
            Get
                Return BusinessObjectFactory.FWB.FormulationMaterials.GetAutoPersistChangesValue()
            End Get
            Set(value As Boolean)
                BusinessObjectFactory.FWB.FormulationMaterials.SetAutoPersistChangesValue(value)
            End Set
        End Property

        ''' <summary>
        ''' Saves the specified material to specification
        ''' </summary>
        ''' <param name="aMaterial">Material</param>
        ''' <returns>True if successful, false otherwise</returns>
        Public Function SaveToSpecification(aMaterial As IFormulationMaterial) As Boolean Implements IFormulaWorkbenchProcedures.SaveToSpecification
            Dim lMaterial = aMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            Dim lRequest = aMaterial.Request.GetInternalDTO(Of RequestFullDTO)()
            ' If the request has no FormulaWorkbench, the header argument is Nothing rather than
            ' an exception.
            Return BusinessObjectFactory.FWB.FormulationMaterials.SaveToSpecification(lMaterial, lRequest.FormulaWorkbench?.FormulationBomHeader)
        End Function

        ''' <summary>
        ''' Disables any calculations that are made on any material from request
        ''' </summary>
        Public Sub SuspendCalculations() Implements IFormulaWorkbenchProcedures.SuspendCalculations
            ' Pairs with ResumeCalculations. Edits made between the two calls are not recalculated
            ' until resuming.
            BusinessObjectFactory.FWB.FormulationMaterials.DisableCalculations()
        End Sub

        ''' <summary>
        ''' Enables calculations for any material from request and launches any calculations that is needed (from the state the request was in the moment that the calculations were disabled)
        ''' </summary>
        Public Sub ResumeCalculations() Implements IFormulaWorkbenchProcedures.ResumeCalculations
            BusinessObjectFactory.FWB.FormulationMaterials.EnableCalculations()
        End Sub

        ''' <summary>
        ''' Updates the materials from request
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        Public Sub TriggerCalculations(aRequest As IRequest) Implements IFormulaWorkbenchProcedures.TriggerCalculations
            Dim lRequest = aRequest.GetInternalDTO(Of RequestFullDTO)()
            ' Recalculates all materials of the request. The result is saved only when
            ' AutoPersistChanges is set.
            BusinessObjectFactory.FWB.FormulationMaterials.TriggerCalculations(lRequest, CalculationsFor.All, True, Nothing)
            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aRequest)
            End If
        End Sub

        ''' <summary>
        ''' Removes a material from the formula workbench
        ''' </summary>
        ''' <param name="aParentMaterial">Parent material from where the material will be removed</param>
        ''' <param name="aMaterialToRemove">Material that willl be removed</param>
        Public Sub RemoveMaterial(aParentMaterial As IFormulationMaterial, aMaterialToRemove As IFormulationMaterial) Implements IFormulaWorkbenchProcedures.RemoveMaterial
            ' Missing inputs make this a silent no-op rather than an error.
            If aParentMaterial Is Nothing OrElse aParentMaterial.Request Is Nothing OrElse
               aParentMaterial.Materials Is Nothing OrElse aMaterialToRemove Is Nothing Then Exit Sub

            Dim lRequest = aParentMaterial.Request.GetInternalDTO(Of RequestFullDTO)()
            Dim lParentMaterial = aParentMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            Dim lMaterialToRemove = aMaterialToRemove.GetInternalDTO(Of FormulationMaterialDTO)()
            BusinessObjectFactory.FWB.FormulationMaterials.RemoveMaterial(lRequest, lParentMaterial, lMaterialToRemove)
            ' The parent wrapper is refreshed after the DTO change so its Materials reflect the
            ' removal. CType throws InvalidCastException if aParentMaterial is not a
            ' FormulationMaterial.
            CType(aParentMaterial, FormulationMaterial).RefreshChildMaterials()
            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aParentMaterial.Request)
            End If
        End Sub

        ''' <summary>
        ''' Adds a material in the specified position, based on material number
        ''' </summary>
        ''' <param name="aParentMaterial">Parent material where the material will be added</param>
        ''' <param name="aMaterialValue">New material material value</param>
        ''' <param name="aVersion">Specifies the version of the new material</param>
        ''' <param name="aAt">Position where the new material will be added</param>
        Public Sub AddMaterial(aParentMaterial As IFormulationMaterial, aMaterialValue As String, Optional aVersion As Decimal = -1, Optional aAt As Integer = -1) Implements IFormulaWorkbenchProcedures.AddMaterial
            ' A null or empty material value makes this a no-op, as do missing parent data.
            If aParentMaterial Is Nothing OrElse aParentMaterial.Request Is Nothing OrElse aParentMaterial.Materials Is Nothing OrElse
                String.IsNullOrEmpty(aMaterialValue) Then Exit Sub

            Dim lRequest = aParentMaterial.Request.GetInternalDTO(Of RequestFullDTO)()
            Dim lParentMaterial = aParentMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            Dim lFormulationLayout = GetFormulationLayout(aParentMaterial.Request)
            ' aVersion is always wrapped as a non-null Decimal?, even when it is the -1 default.
            ' aAt is passed through unchanged, including its -1 default.
            BusinessObjectFactory.FWB.FormulationMaterials.AddMaterial(lRequest, lFormulationLayout, lParentMaterial, aMaterialValue, New Decimal?(aVersion), aAt)
            CType(aParentMaterial, FormulationMaterial).RefreshChildMaterials()
            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aParentMaterial.Request)
            End If
        End Sub

        ''' <summary>
        ''' Adds a material in the specified position
        ''' </summary>
        ''' <param name="aParentMaterial">Parent material where the material will be added</param>
        ''' <param name="aNewMaterial">New material</param>
        ''' <param name="aAt">Position where the new material will be added</param>
        Public Sub AddMaterial(aParentMaterial As IFormulationMaterial, aNewMaterial As IFormulationMaterial, Optional aAt As Integer = -1) Implements IFormulaWorkbenchProcedures.AddMaterial
            ' Any missing input makes this a no-op.
            If aParentMaterial Is Nothing OrElse aParentMaterial.Request Is Nothing OrElse aParentMaterial.Materials Is Nothing OrElse aNewMaterial Is Nothing Then Exit Sub

            Dim lRequest = aParentMaterial.Request.GetInternalDTO(Of RequestFullDTO)()
            Dim lParentMaterial = aParentMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            Dim lFormulationLayout = GetFormulationLayout(aParentMaterial.Request)
            Dim lNewMaterial = aNewMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            BusinessObjectFactory.FWB.FormulationMaterials.AddMaterial(lRequest, lFormulationLayout, lParentMaterial, lNewMaterial, aAt, True)
            CType(aParentMaterial, FormulationMaterial).RefreshChildMaterials()
            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aParentMaterial.Request)
            End If
        End Sub


        ''' <summary>
        ''' Adds a test material based on a material value and a description
        ''' </summary>
        ''' <param name="aParentMaterial">Parent material where the material will be added</param>
        ''' <param name="aMaterialValue">New material value</param>
        ''' <param name="aAt">Position where the new material will be added</param>
        ''' <param name="aDescription">New material description</param>
        Public Sub AddTestMaterial(aParentMaterial As IFormulationMaterial, aMaterialValue As String, aDescription As String, Optional aAt As Integer = -1) Implements IFormulaWorkbenchProcedures.AddTestMaterial
            ' aParentMaterial, its Request, and both IDs must be set. Reading .Value on an empty
            ' ID throws InvalidOperationException.
            Dim lRequest = aParentMaterial.Request
            Dim lDTORequest = lRequest.GetInternalDTO(Of RequestFullDTO)()

            Dim lDTO As New FormulationMaterialDTO
            ' A test material has specification 0 and version 0. LinkToSpecification later
            ' replaces both.
            lDTO.Specification = 0
            lDTO.SpecificationVersion = 0
            lDTO.Description = aDescription
            lDTO.MaterialValue = aMaterialValue
            lDTO.Request = lRequest.ID.Value

            ' Passes the parent's ID. LoadTestMaterial passes -1 in this slot instead.
            BusinessObjectFactory.FWB.FormulationMaterials.LoadDataForFormulationMaterial(lDTORequest, lDTO, aParentMaterial.ID.Value)

            ' Only a positive aAt moves the material. With 0 or the default -1 it stays where
            ' LoadDataForFormulationMaterial put it.
            If aAt > 0 Then
                Dim lDTOParent = aParentMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
                BusinessObjectFactory.FWB.FormulationMaterials.MoveMaterial(lDTOParent, lDTO, aAt)
            End If

            CType(aParentMaterial, FormulationMaterial).RefreshChildMaterials()
            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aParentMaterial.Request)
            End If
        End Sub

        ''' <summary>
        ''' Creates a test material. It is not yet connected to the formulation.
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        ''' <param name="aMaterialValue">material value</param>
        ''' <param name="aDescription">material description</param>
        ''' <param name="aPlantId">PlantId</param>
        ''' <returns>New test material</returns>
        Public Function LoadTestMaterial(aRequest As IRequest, aMaterialValue As String, aDescription As String, aPlantId As Decimal) As IFormulationMaterial Implements IFormulaWorkbenchProcedures.LoadTestMaterial
            ' Loads the workbench before reading the request DTO, so the header initialization
            ' below has a workbench to work on.
            CType(aRequest, Request).EnsureFwbIsLoaded()
            Dim lDTORequest = aRequest.GetInternalDTO(Of RequestFullDTO)()

            ' Alternative and BOM usage are both set to 0, matching the defaults of the public
            ' InitializeFromulationLocationAndHeader.
            BusinessObjectFactory.FWB.FormulationMaterials.InitializeFromulationLocationAndHeader(lDTORequest, aPlantId, 0D, 0D)

            Dim lDTO As New FormulationMaterialDTO

            lDTO.Specification = 0
            lDTO.SpecificationVersion = 0
            lDTO.Description = aDescription
            lDTO.MaterialValue = aMaterialValue

            lDTO.Request = aRequest.ID.Value
            ' Passes -1 where AddTestMaterial passes a parent ID. The result is returned to the
            ' caller rather than placed under a parent material here.
            lDTO = BusinessObjectFactory.FWB.FormulationMaterials.LoadDataForFormulationMaterial(lDTORequest, lDTO, -1D)
            Dim lRet = New FormulationMaterial(lDTO, API, aRequest)
            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aRequest)
            End If
            ' Runs after the optional save, and also when AutoPersistChanges is off.
            CType(aRequest, Request).ResetFormulationCache()
            Return lRet
        End Function

        ''' <summary>
        ''' Creates a material based on specification, but it will not be linked to it within the formulation.
        ''' calculations will not be executed using this object!
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        ''' <param name="aSpecification">Specification to load</param>
        ''' <param name="aPlantId">PlantId</param>
        ''' <returns>New material based on specification</returns>
        Public Function LoadSpecification(aRequest As IRequest, aSpecification As ISpecification, aPlantId As Decimal) As IFormulationMaterial Implements IFormulaWorkbenchProcedures.LoadSpecification
            CType(aRequest, Request).EnsureFwbIsLoaded()
            Dim lDTORequest = aRequest.GetInternalDTO(Of RequestFullDTO)()

            BusinessObjectFactory.FWB.FormulationMaterials.InitializeFromulationLocationAndHeader(lDTORequest, aPlantId, 0D, 0D)

            ' The typed Nothing selects the ISpecification/BomHeader overload. An untyped Nothing
            ' also converts to Decimal, so the call could resolve to a different LoadSpecification
            ' overload instead.
            Return LoadSpecification(aRequest, aSpecification, DirectCast(Nothing, BomHeader))
        End Function

        ''' <summary>
        ''' Creates a material based on specification, but it will not be linked to it within the formulation.
        ''' calculations will not be executed using this object!
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        ''' <param name="aSpecificationValue">Specification value</param>
        ''' <param name="aPlantId">PlantId</param>
        ''' <param name="aVersion">Specification version</param>
        ''' <returns>New material based on specification</returns>
        Public Function LoadSpecification(aRequest As IRequest, aSpecificationValue As String, aPlantId As Decimal, Optional aVersion As Decimal = -1) As IFormulationMaterial Implements IFormulaWorkbenchProcedures.LoadSpecification
            CType(aRequest, Request).EnsureFwbIsLoaded()
            Dim lDTORequest = aRequest.GetInternalDTO(Of RequestFullDTO)()

            BusinessObjectFactory.FWB.FormulationMaterials.InitializeFromulationLocationAndHeader(lDTORequest, aPlantId, 0D, 0D)

            ' The typed Nothing makes aVersion the version argument of the String/BomHeader
            ' overload. Without it, the call could bind back to this plant-id overload.
            Return LoadSpecification(aRequest, aSpecificationValue, aVersion, DirectCast(Nothing, BomHeader))
        End Function

        ''' <summary>
        ''' Creates a material based on specification, but it will not be linked to it within the formulation.
        ''' calculations will not be executed using this object!
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        ''' <param name="aSpecification">Specification to load</param>
        ''' <param name="aBomHeader">Bom Header</param>
        ''' <returns>New material based on specification</returns>
        Public Function LoadSpecification(aRequest As IRequest, aSpecification As ISpecification, Optional aBomHeader As BomHeader = Nothing) As IFormulationMaterial Implements IFormulaWorkbenchProcedures.LoadSpecification
            CType(aRequest, Request).EnsureFwbIsLoaded()
            Dim lDTORequest = aRequest.GetInternalDTO(Of RequestFullDTO)()
            Dim lBomHeader As BillOfMaterialHeaderDTO = Nothing
            If aBomHeader IsNot Nothing Then
                ' Copies the model header into a DTO, with Plant mapped to Location. When
                ' aBomHeader is Nothing, no header is passed.
                lBomHeader = New BillOfMaterialHeaderDTO() With {
                    .Location = aBomHeader.Plant,
                    .Alternative = aBomHeader.Alternative,
                    .BaseQuantity = aBomHeader.BaseQuantity,
                    .BomUsage = aBomHeader.BomUsage
                }
            End If

            ' aSpecification must be non-null with ID and Version set; otherwise .Value throws.
            Dim lDTO = BusinessObjectFactory.FWB.FormulationMaterials.CreateMaterial(lDTORequest, aSpecification.ID.Value, aSpecification.Version.Value, lBomHeader, -1D)

            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aRequest)
            End If
            ' Runs after the optional save, and also when AutoPersistChanges is off.
            CType(aRequest, Request).ResetFormulationCache()

            Return New FormulationMaterial(lDTO, API, aRequest)
        End Function

        ''' <summary>
        ''' Creates a material based on specification, but it will not be linked to it within the formulation.
        ''' calculations will not be executed using this object!
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        ''' <param name="aSpecificationValue">Specification Value</param>
        ''' <param name="aVersion">Specification version</param>
        ''' <param name="aBomHeader">Bom Header</param>
        ''' <returns>New material based on specification</returns>
        Public Function LoadSpecification(aRequest As IRequest, aSpecificationValue As String, Optional aVersion As Decimal = -1, Optional aBomHeader As BomHeader = Nothing) As IFormulationMaterial Implements IFormulaWorkbenchProcedures.LoadSpecification
            Dim lSpecification As ISpecification
            ' Only a positive version picks that exact version. With 0 or the default -1, the
            ' latest specification is loaded.
            If aVersion > 0 Then
                lSpecification = API.Specification.GetSpecification(aSpecificationValue, aVersion)
            Else
                lSpecification = API.Specification.GetLatestSpecification(aSpecificationValue)
            End If

            Return LoadSpecification(aRequest, lSpecification, aBomHeader)
        End Function

        ''' <summary>
        ''' Creates a material based on specification. it is not yet connected to the formulation.
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        ''' <param name="aSpecification">Specification to load</param>
        ''' <param name="aBomHeader">BomHeader</param>
        ''' <param name="aFormulationBomHeader">Formulation bom header</param>
        ''' <returns>New material based on specification</returns>
        Public Function CreateMaterial(aRequest As IRequest,
                                       aSpecification As ISpecification,
                                       Optional aBomHeader As BomHeader = Nothing,
                                       Optional aFormulationBomHeader As FormulationBomHeaderDTO = Nothing) As IFormulationMaterial Implements IFormulaWorkbenchProcedures.CreateMaterial
            Dim lFormulationLayout = GetFormulationLayout(aRequest)
            Dim lDTORequest = aRequest.GetInternalDTO(Of RequestFullDTO)()
            CType(aRequest, Request).EnsureFwbIsLoaded()
            ' Defaults to the workbench's formulation BOM header, or Nothing if there is no
            ' workbench. A non-null argument overrides it.
            Dim lFormulationBomHeader = lDTORequest.FormulaWorkbench?.FormulationBomHeader
            If aFormulationBomHeader IsNot Nothing Then
                lFormulationBomHeader = aFormulationBomHeader
            End If
            Dim lBomHeader As BillOfMaterialHeaderDTO = Nothing
            If aBomHeader IsNot Nothing Then
                lBomHeader = New BillOfMaterialHeaderDTO() With {
                    .Location = aBomHeader.Plant,
                    .Alternative = aBomHeader.Alternative,
                    .BaseQuantity = aBomHeader.BaseQuantity,
                    .BomUsage = aBomHeader.BomUsage
                }
            End If
            ' Nothing is saved here even when AutoPersistChanges is on. The material only enters
            ' the formulation through AddMaterial or ReplaceMaterial.
            Dim lDTO As FormulationMaterialDTO = BusinessObjectFactory.FWB.FormulationMaterials.CreateMaterial(aRequest.ID.Value, aSpecification.ID.Value, aSpecification.Version.Value, lFormulationLayout, lBomHeader, lFormulationBomHeader, Nothing)

            Return New FormulationMaterial(lDTO, API, aRequest)
        End Function

        ''' <summary>
        ''' Creates a material based on specification. it is not yet connected to the formulation.
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        ''' <param name="aSpecificationValue">Specification</param>
        ''' <param name="aSpecificationVersion">Version</param>
        ''' <param name="aBomHeader">BomHeader</param>
        ''' <param name="aFormulationBomHeader">Formulation bom header</param>
        ''' <returns>New material based on specification</returns>
        Public Function CreateMaterial(aRequest As IRequest,
                                       aSpecificationValue As String,
                                       Optional aSpecificationVersion As Decimal = -1,
                                       Optional aBomHeader As BomHeader = Nothing,
                                       Optional aFormulationBomHeader As FormulationBomHeaderDTO = Nothing) As IFormulationMaterial Implements IFormulaWorkbenchProcedures.CreateMaterial
            Dim lSpecification As ISpecification
            ' Same version rule as LoadSpecification: a positive value loads that version, and
            ' anything else loads the latest.
            If aSpecificationVersion > 0 Then
                lSpecification = API.Specification.GetSpecification(aSpecificationValue, aSpecificationVersion)
            Else
                lSpecification = API.Specification.GetLatestSpecification(aSpecificationValue)
            End If

            Return CreateMaterial(aRequest, lSpecification, aBomHeader, aFormulationBomHeader)
        End Function

        ''' <summary>
        ''' Creates a test material. It is not yet connected to the formulation.
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        ''' <param name="aMaterialValue">material value</param>
        ''' <param name="aDescription">material description</param>
        ''' <returns>New test material</returns>
        Public Function CreateTestMaterial(aRequest As IRequest, aMaterialValue As String, aDescription As String) As IFormulationMaterial Implements IFormulaWorkbenchProcedures.CreateTestMaterial
            CType(aRequest, Request).EnsureFwbIsLoaded()
            Dim lDTORequest = aRequest.GetInternalDTO(Of RequestFullDTO)()
            Dim lFormulationLayout = GetFormulationLayout(aRequest)

            Dim lDTO As New FormulationMaterialDTO

            lDTO.Specification = 0
            lDTO.SpecificationVersion = 0
            lDTO.Description = aDescription
            lDTO.MaterialValue = aMaterialValue

            lDTO.Request = aRequest.ID.Value
            ' Uses the layout-and-header overload. Neither the material nor the request is saved
            ' here.
            lDTO = BusinessObjectFactory.FWB.FormulationMaterials.LoadDataForFormulationMaterial(lDTO, lFormulationLayout, lDTORequest.FormulaWorkbench?.FormulationBomHeader, Nothing)

            Return New FormulationMaterial(lDTO, API, aRequest)
        End Function

        ''' <summary>
        ''' Replaces an material with a new material. The new material is in fact the old material that was removed with the old material.
        ''' </summary>
        ''' <param name="aOldMaterial">Material to be replaced</param>
        ''' <param name="aNewMaterial">New material</param>
        Public Sub ReplaceMaterial(aOldMaterial As IFormulationMaterial, aNewMaterial As IFormulationMaterial) Implements IFormulaWorkbenchProcedures.ReplaceMaterial
            ' A parent is required because the replacement takes place in the parent's child list.
            ' Any missing input is a no-op.
            If aOldMaterial Is Nothing OrElse aOldMaterial.Request Is Nothing OrElse aOldMaterial.ParentMaterial Is Nothing OrElse aNewMaterial Is Nothing Then Exit Sub
            Dim lRequest = aOldMaterial.Request.GetInternalDTO(Of RequestFullDTO)()
            Dim lParentMaterial = aOldMaterial.ParentMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            Dim lFormulationLayout = GetFormulationLayout(aOldMaterial.Request)

            Dim lOldMaterial = aOldMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            Dim lDtoNewMaterial = aNewMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            BusinessObjectFactory.FWB.FormulationMaterials.ReplaceMaterial(lRequest, lFormulationLayout, lParentMaterial, lOldMaterial, lDtoNewMaterial, False, True)
            ' Points the new wrapper at the same parent as the material it replaces. The string
            ' overload below has no new wrapper to update.
            aNewMaterial.ParentMaterial = aOldMaterial.ParentMaterial
            ' Refreshes the parent after the replace so its child list shows the new material.
            ' This happens whether or not changes are persisted.
            CType(aOldMaterial.ParentMaterial, FormulationMaterial).RefreshChildMaterials()
            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aOldMaterial.Request)
            End If

        End Sub

        ''' <summary>
        ''' Replaces an material with a material value
        ''' </summary>
        ''' <param name="aOldMaterial">Material to be replaced</param>
        ''' <param name="aMaterialValue">material value of new material</param>
        Public Sub ReplaceMaterial(aOldMaterial As IFormulationMaterial, aMaterialValue As String) Implements IFormulaWorkbenchProcedures.ReplaceMaterial
            ' A null or empty material value, or a missing parent, makes this a no-op.
            If aOldMaterial Is Nothing OrElse aOldMaterial.Request Is Nothing OrElse aOldMaterial.ParentMaterial Is Nothing OrElse String.IsNullOrEmpty(aMaterialValue) Then Exit Sub

            Dim lRequest = aOldMaterial.Request.GetInternalDTO(Of RequestFullDTO)()
            Dim lParentMaterial = aOldMaterial.ParentMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            Dim lFormulationLayout = GetFormulationLayout(aOldMaterial.Request)
            Dim lOldMaterial = aOldMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            BusinessObjectFactory.FWB.FormulationMaterials.ReplaceMaterial(lRequest, lFormulationLayout, lParentMaterial, lOldMaterial, aMaterialValue, Nothing)
            CType(aOldMaterial.ParentMaterial, FormulationMaterial).RefreshChildMaterials()
            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aOldMaterial.Request)
            End If

        End Sub


        ''' <summary>
        ''' Moves an material to another position
        ''' </summary>
        ''' <param name="aMaterialToMove">Material that will be moved</param>
        ''' <param name="aNewPosition">New position of the item</param>
        Public Sub MoveMaterial(aMaterialToMove As IFormulationMaterial, aNewPosition As Integer) Implements IFormulaWorkbenchProcedures.MoveMaterial
            ' aMaterialToMove and its ParentMaterial must be set; there is no guard here.
            Dim lParentMaterial = aMaterialToMove.ParentMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            Dim lMaterial = aMaterialToMove.GetInternalDTO(Of FormulationMaterialDTO)()

            BusinessObjectFactory.FWB.FormulationMaterials.MoveMaterial(lParentMaterial, lMaterial, aNewPosition)
            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aMaterialToMove.Request)
            End If
        End Sub

        ''' <summary>
        ''' Sets initial values for FWB
        ''' </summary>
        ''' <param name="aRequest">Initial request setter is used</param>
        ''' <param name="aPlantId">plant Id for formulaltion group</param>
        ''' <param name="aAlternative">alternative</param>
        ''' <param name="aBomUsage">bom usage</param>
        Public Sub InitializeFromulationLocationAndHeader(aRequest As IRequest, aPlantId As Decimal, Optional aAlternative As Decimal = 0, Optional aBomUsage As Decimal = 0) Implements IFormulaWorkbenchProcedures.InitializeFromulationLocationAndHeader

            ' The workbench must be loaded before the DTO is read, so the initialization acts on
            ' it.
            CType(aRequest, Request).EnsureFwbIsLoaded()

            Dim lDTORequest = aRequest.GetInternalDTO(Of RequestFullDTO)()
            BusinessObjectFactory.FWB.FormulationMaterials.InitializeFromulationLocationAndHeader(lDTORequest, aPlantId, aAlternative, aBomUsage)
            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aRequest)
            End If
        End Sub

        ''' <summary>
        ''' Links a material to a specification and version
        ''' </summary>
        ''' <param name="aMaterial">Material to be linked</param>
        ''' <param name="aSpecId">Specification Id</param>
        ''' <param name="aSpecVersion">Specification Version</param>
        Public Sub LinkToSpecification(aMaterial As IFormulationMaterial, aSpecId As Decimal, aSpecVersion As Decimal) Implements IFormulaWorkbenchProcedures.LinkToSpecification
            ' Only the two DTO fields change. No recalculation is started here.
            Dim lDTO = aMaterial.GetInternalDTO(Of FormulationMaterialDTO)()
            lDTO.Specification = aSpecId
            lDTO.SpecificationVersion = aSpecVersion
            If AutoPersistChanges Then
                Me.UpdateFormulaWorkbench(aMaterial.Request)
            End If
        End Sub

        ''' <summary>
        ''' Links a material to a specification
        ''' </summary>
        ''' <param name="aMaterial">Material to be linked</param>
        ''' <param name="aSpec">Specification</param>
        Public Sub LinkToSpecification(aMaterial As IFormulationMaterial, aSpec As ISpecification) Implements IFormulaWorkbenchProcedures.LinkToSpecification
            ' Nothing for either argument is ignored without error.
            If aSpec Is Nothing OrElse aMaterial Is Nothing Then Exit Sub
            LinkToSpecification(aMaterial, aSpec.ID.Value, aSpec.Version.Value)
        End Sub

        ''' <summary>
        ''' Updates the FWB from request (saves changes)
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        Public Sub UpdateFormulaWorkbench(aRequest As IRequest) Implements IFormulaWorkbenchProcedures.UpdateFormulaWorkbench
            ' The initial snapshot is passed alongside the current state to both updates below.
            Dim lInitialRequest = aRequest.GetInitialInternalDTO(Of RequestFullDTO)()
            Dim lRequest = aRequest.GetInternalDTO(Of RequestFullDTO)()
            ' The workbench is saved first, then the location links.
            BusinessObjectFactory.FWB.FormulaWorkbench.Update(lRequest, lInitialRequest, False)
            ' The ?. operator passes Nothing when either side has no LocationTypes. The last
            ' argument is always -1.
            BusinessObjectFactory.LocationLink.Update(lRequest.LocationTypes?.ToList(), lInitialRequest.LocationTypes?.ToList(), lRequest.ObjectType, lRequest.ID, New Decimal?(-1D))
        End Sub

        ''' <summary>
        ''' Updates the material values for materials from request
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        Public Sub UpdateMaterials(aRequest As IRequest) Implements IFormulaWorkbenchProcedures.UpdateMaterials
            ' Saves material values only, without location links, and runs regardless of
            ' AutoPersistChanges.
            Dim lInitialRequest = aRequest.GetInitialInternalDTO(Of RequestFullDTO)()
            Dim lRequest = aRequest.GetInternalDTO(Of RequestFullDTO)()
            BusinessObjectFactory.FWB.FormulaWorkbench.UpdateMaterials(lRequest, lInitialRequest)
        End Sub

        ''' <summary>
        ''' Gets the formulation layout
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        ''' <returns>Formulation layout</returns>
        Private Function GetFormulationLayout(aRequest As IRequest) As FormulationLayoutDTO
            ' CType throws InvalidCastException if aRequest is not a Request.
            Dim lRequest As Request = CType(aRequest, Request)
            lRequest.EnsureFwbIsLoaded()
            Dim lDTORequest = aRequest.GetInternalDTO(Of RequestFullDTO)()
            Dim lFormulaWorkbench As FormulaWorkbenchDTO = lDTORequest.FormulaWorkbench
            ' Returns the first Formulation-type layout, or Nothing if there is no workbench, no
            ' layouts, or no match. Callers pass Nothing on.
            Return lFormulaWorkbench?.FormulationGridLayouts?.FirstOrDefault(Function(aLy) aLy.LayoutType = LayoutType.FormulationList)
        End Function

    End Class
End Namespace
