Imports RnD.Model
Imports RnD.Model.Belmebex
Imports RnD.Model.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Namespace API.Procedures
    ''' <summary>
    ''' Two sentinels run through this interface. A version of -1 means the current version, and an
    ''' aAt of -1 means append at the end. MoveMaterial, by contrast, takes a 0-based position. In
    ''' the AddMaterial overload with a String material value, the third positional argument is the
    ''' version, not the position, so appending at index 2 is written AddMaterial(parent, value,
    ''' aAt:=2). The two LoadSpecification overloads that take a String value both accept a
    ''' three-argument call with a number: that number is a plant id in one overload and a version
    ''' in the other. Name the argument (aPlantId:= or aVersion:=) to make the choice explicit.
    ''' SuspendCalculations should be paired with ResumeCalculations, with the resume in a Finally
    ''' block, so an exception does not leave calculations suspended. SaveToSpecification reports
    ''' success as a Boolean, which callers should check instead of assuming the save happened.
    ''' Versions are Decimal while positions are Integer.
    ''' </summary>
    Public Interface IFormulaWorkbenchProcedures
        ''' <summary>
        ''' Sets or gets if the FWB Service shall automatically save to database any change to any formulation object.
        ''' </summary>
        ''' <returns></returns>
        Property AutoPersistChanges As Boolean

        ''' <summary>
        ''' Saves the values of <paramref name="aMaterial">Material</paramref> and its children to the underlying Specification
        ''' </summary>
        ''' <param name="aMaterial">Material to save</param>
        ''' <returns>True if succesfull, false otherwise.</returns>
        Function SaveToSpecification(aMaterial As IFormulationMaterial) As Boolean


        ''' <summary>
        ''' Triggers an update of the FWB calculations
        ''' </summary>
        ''' <param name="aRequest">Objects holding the root formualtion material</param>
        ''' <remarks></remarks>
        Sub UpdateFormulaWorkbench(aRequest As IRequest)


        ''' <summary>
        ''' Suspends the calculations.
        ''' </summary>
        Sub SuspendCalculations()

        ''' <summary>
        ''' Resumes the calculations. performing them once on the first formulation material.
        ''' </summary>
        Sub ResumeCalculations()

        ''' <summary>
        ''' Triggers a re-calculation on the formulation material root tree.
        ''' </summary>
        ''' <param name="aRequest">The request holding the formulation material root tree.</param>
        Sub TriggerCalculations(aRequest As IRequest)

        ''' <summary>
        ''' Adds the material as child to the parent.
        ''' </summary>
        ''' <param name="aParentMaterial">Parent material to add to</param>
        ''' <param name="aMaterialToAdd">material to add</param>
        ''' <param name="aAt">Optional parameter indicating at what position to add the material. Value of -1 (default) results in add at end.</param>
        ''' <remarks></remarks>
        Sub AddMaterial(aParentMaterial As IFormulationMaterial, aMaterialToAdd As IFormulationMaterial, Optional aAt As Integer = -1)

        ''' <summary>
        ''' Loads the specification and adds it as child (as material) to the Parent
        ''' </summary>
        ''' <param name="aParentMaterial">The material to add this material to</param>
        ''' <param name="aMaterialValue">The inci code of the specification.</param>
        ''' <param name="aVersion">Version of the specification. Default (or -1) results in the current version.</param>
        ''' <param name="aAt">Optional parameter indicating at what position to add the material. Value of -1 (default) results in add at end.</param>
        ''' <remarks></remarks>
        Sub AddMaterial(aParentMaterial As IFormulationMaterial, aMaterialValue As String, Optional aVersion As Decimal = -1, Optional aAt As Integer = -1)

        ''' <summary>
        ''' Adds the "dummy" material as child of the pase material.
        ''' </summary>
        ''' <param name="aParentMaterial">Parent material to add to</param>
        ''' <param name="aMaterialValue">The id of the materal</param>
        ''' <param name="aDescription">The description of the material</param>
        ''' <param name="aAt">Optional parameter indicating at what position to add the material. Value of -1 (default) results in add at end.</param>
        ''' <remarks></remarks>
        Sub AddTestMaterial(aParentMaterial As IFormulationMaterial, aMaterialValue As String, aDescription As String, Optional aAt As Integer = -1)

        ''' <summary>
        ''' Removes the material from the parents children, deletes the node from the database
        ''' </summary>
        ''' <param name="aParentMaterial">The parent material</param>
        ''' <param name="aMaterialToRemove">The material to remove</param>
        ''' <remarks></remarks>
        Sub RemoveMaterial(aParentMaterial As IFormulationMaterial, aMaterialToRemove As IFormulationMaterial)

        ''' <summary>
        ''' Changes the the existing material to the Material
        ''' </summary>
        ''' <param name="aOldMaterial">The existing material</param>
        ''' <param name="aMaterialValue">The new material id.</param>
        ''' <remarks>This function will keep the percentage values.</remarks>
        Sub ReplaceMaterial(aOldMaterial As IFormulationMaterial, aMaterialValue As String)

        ''' <summary>
        ''' Changes the the existing material to the Material
        ''' </summary>
        ''' <param name="aOldMaterial">The existing material</param>
        ''' <param name="aNewMaterial">The new material.</param>
        ''' <remarks>This function will keep the percentage values.</remarks>
        Sub ReplaceMaterial(aOldMaterial As IFormulationMaterial, aNewMaterial As IFormulationMaterial)

        ''' <summary>
        ''' Sets the FormulationLocationId on the Request and Creates the FormulationMaterial root.
        ''' </summary>
        ''' <param name="aRequest">The request</param>
        ''' <param name="aPlantId">The plant code</param>
        ''' <param name="aAlternative">The Alternative</param>
        ''' <param name="aBomUsage">The BomUsage</param>
        ''' <remarks></remarks>
        Sub InitializeFromulationLocationAndHeader(aRequest As IRequest,
                                                   aPlantId As Decimal,
                                                   Optional aAlternative As Decimal = 0,
                                                   Optional aBomUsage As Decimal = 0)

#Region "LoadSpecification (Retrieve Existing or create Specification Material)"


        ''' <summary>
        ''' Loas the specification into the formulation workbench.
        ''' </summary>
        ''' <param name="aRequest">The request containing the FormulationMaterial.</param>
        ''' <param name="aSpecification">The Specification to load</param>
        ''' <returns>Formulation material containing the materials related to the FWB (or existing as according its children (materials).)</returns>
        Function LoadSpecification(aRequest As IRequest, aSpecification As ISpecification, aPlantId As Decimal) As IFormulationMaterial

        ''' <summary>
        ''' Loads the specification into the formulation workbench.
        ''' </summary>
        ''' <param name="aRequest">The request containing the FormulationMaterial.</param>
        ''' <param name="aSpecificationValue">The Specification to load</param>
        ''' <param name="aVersion">The version of the specification. Default (or -1) results in current version.</param>
        '''This parameter shall be removed. In the near future, the Formula Workbench will work with the approved version only. In line with the Business logic of Interface, the method CreateFormulaMaterial will thus have to change in such a way that the version parameter will be removed and the latest approved version will be returned.
        ''' <returns>Formulation material containing the materials related to the FWB (or existing as according its children (materials).)</returns>
        Function LoadSpecification(aRequest As IRequest, aSpecificationValue As String, aPlantId As Decimal, Optional aVersion As Decimal = -1) As IFormulationMaterial
        'full version will basically use BomHeader

        'this one loads latest EFFECTIVE VERSION
        Function LoadSpecification(aRequest As IRequest, aSpecification As ISpecification, Optional aBomHeader As BomHeader = Nothing) As IFormulationMaterial


        'this one loads latest EFFECTIVE VERSION
        Function LoadSpecification(aRequest As IRequest, aSpecificationValue As String, Optional aVersion As Decimal = -1, Optional aBomHeader As BomHeader = Nothing) As IFormulationMaterial

#End Region


        ''' <summary>
        ''' Loads the test material into the formulation workbench. If the path already exists, the path is returned containing the last found node.
        ''' </summary>
        ''' <param name="aRequest">The request containing the FormulationMaterial.</param>
        ''' <param name="aMaterialValue">The short description of the material</param>
        ''' <param name="aDescription">Description of the material</param>
        ''' <param name="aPlantId">The plantid to add the material to</param>
        ''' <returns>Formulation material containing the materials related to the FWB</returns>
        ''' <remarks>Will add a leading 'X' in front of the material Id to make it a test material.</remarks>
        Function LoadTestMaterial(aRequest As IRequest, aMaterialValue As String, aDescription As String, aPlantId As Decimal) As IFormulationMaterial


        ''' <summary>
        ''' Creates the Formulation Material belonging to the Specification.
        ''' </summary>
        ''' <param name="aRequest">The request containing the specification.</param>
        ''' <returns>Formulation material containing all needed information to display it in the FWB</returns>
        ''' <remarks></remarks>
        Function CreateMaterial(aRequest As IRequest, aSpecification As ISpecification, Optional aBomHeader As BomHeader = Nothing, Optional aFormulationBomHeader As FormulationBomHeaderDTO = Nothing) As IFormulationMaterial


        ''' <summary>
        ''' Creates the Formulation Material belonging to the Specification.
        ''' </summary>
        ''' <param name="aRequest">The request containing the specification.</param>
        ''' <returns>Formulation material containing all needed information to display it in the FWB</returns>
        ''' <remarks></remarks>
        Function CreateMaterial(aRequest As IRequest, aSpecificationValue As String, Optional aSpecificationVersion As Decimal = -1, Optional aBomHeader As BomHeader = Nothing, Optional aFormulationBomHeader As FormulationBomHeaderDTO = Nothing) As IFormulationMaterial

        ''' <summary>
        ''' Creates the Formulation Material belonging to the "dummy" materal.
        ''' </summary>
        ''' <param name="aRequest">The request containing the specification.</param>
        ''' <returns>Formulation material containing all needed information to display it in the FWB</returns>
        ''' <remarks></remarks>
        Function CreateTestMaterial(aRequest As IRequest, aMaterialValue As String, aDescription As String) As IFormulationMaterial

        ''' <summary>
        ''' Moves the given Formulation Matrial to the mentioned position
        ''' </summary>
        ''' <param name="aMaterialToMove">The fomulation material to move</param>
        ''' <param name="aNewPosition">The new position (0 based)</param>
        Sub MoveMaterial(aMaterialToMove As IFormulationMaterial, aNewPosition As Integer)

        ''' <summary>
        ''' Links the Formulation Material to the Specification with the given ID and Version.
        ''' </summary>
        ''' <param name="aMaterial">The formulation material to link</param>
        ''' <param name="aSpecId">Specification to link to</param>
        ''' <param name="aSpecVersion">Specification version</param>
        Sub LinkToSpecification(aMaterial As IFormulationMaterial, aSpecId As Decimal, aSpecVersion As Decimal)

        ''' <summary>
        ''' Links the Formulation Material to the Specification
        ''' </summary>
        ''' <param name="aMaterial">The formulation material to link</param>
        ''' <param name="aSpec">Specification to link to</param>
        Sub LinkToSpecification(aMaterial As IFormulationMaterial, aSpec As ISpecification)

        ''' <summary>
        ''' Completes the materials with newly linked specifications
        ''' </summary>
        ''' <param name="aRequest">The request instance.</param>
        ''' <remarks></remarks>
        Sub UpdateMaterials(aRequest As Model.IRequest)
    End Interface
End Namespace
