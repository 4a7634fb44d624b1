Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Factory
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.FormulationType
Imports RnD.Model.EF

Namespace Factory

    ''' <summary>
    ''' Creates the formula workbench business objects (016's FWBIoCContainer gets it through Ninject
    ''' with the session as "aSession"). Every property builds a new object on each read and hands it
    ''' the factory's session.
    ''' </summary>
    Public Class FWBBusinessObjectFactory
        Inherits BusinessLayer.EF.Factory.BusinessObjectFactory
        Implements IFWBBusinessObjectFactory

        ''' <summary>
        ''' The session goes only to the base factory. The properties below read it back through
        ''' mFactorySession, which this class does not declare, so that field comes from the base
        ''' class.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Types written as Global.RnD.FormulaWorkbench.EF.X are named from the root namespace, so
        ''' they resolve the same way from inside Factory. Those written as Formulation.X resolve
        ''' against this project's Formulation namespace.
        ''' </summary>
        Public ReadOnly Property FormulationTypeAssignedLayouts As IFormulationTypeAssignedLayouts Implements IFWBBusinessObjectFactory.FormulationTypeAssignedLayouts
            Get
                Return New Global.RnD.FormulaWorkbench.EF.FormulationTypeAssignedLayouts(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property FormulationTypeFavorites As IFormulationTypeFavorites Implements IFWBBusinessObjectFactory.FormulationTypeFavorites
            Get
                Return New Global.RnD.FormulaWorkbench.EF.FormulationTypeFavorites(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property FormulationAssignedLayouts As IFormulationAssignedLayouts Implements IFWBBusinessObjectFactory.FormulationAssignedLayouts
            Get
                Return New Global.RnD.FormulaWorkbench.EF.FormulationAssignedLayouts(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property FormulationMaterials As IFormulationMaterials Implements IFWBBusinessObjectFactory.FormulationMaterials
            Get
                ' FormulationMaterials derives from FWBBusinessObject, which creates its quantity
                ' calculator lazily for each instance. Two reads of this property therefore give
                ' two objects with separate calculators, so a caller that needs one shared
                ' calculator must keep the returned object.
                Return New Formulation.FormulationMaterials(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property FormulaWorkbench As IFormulaWorkbench Implements IFWBBusinessObjectFactory.FormulaWorkbench
            Get
                Return New Global.RnD.FormulaWorkbench.EF.FormulaWorkbench(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Nothing is cached, so data loaded into an instance from an earlier read is not visible
        ''' through the next read.
        ''' </summary>
        Public ReadOnly Property FormulationFavorites As IFormulationFavorites Implements IFWBBusinessObjectFactory.FormulationFavorites
            Get
                Return New Formulation.FormulationFavorites(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property FormulationComponents As IFormulationMaterialComponents Implements IFWBBusinessObjectFactory.FormulationComponents
            Get
                Return New Global.RnD.FormulaWorkbench.EF.FormulationMaterialComponents(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property FormulationCompare As IFormulationCompare Implements IFWBBusinessObjectFactory.FormulationCompare
            Get
                Return New Global.RnD.FormulaWorkbench.EF.FormulationCompare(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property FormulationPrices As IFormulationPrices Implements IFWBBusinessObjectFactory.FormulationPrices
            Get
                Return New Global.RnD.FormulaWorkbench.EF.FormulationPrices(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property FormulationBomHeader As IFormulationBomHeader Implements IFWBBusinessObjectFactory.FormulationBomHeader
            Get
                Return New Global.RnD.FormulaWorkbench.EF.FormulationBomHeader(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property FormulationParameters As IFormulationMaterialParameters Implements IFWBBusinessObjectFactory.FormulationParameters
            Get
                Return New Formulation.FormulationMaterialParameters(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The builder gets only the session, while FormulationSolver below also receives a solver
        ''' resolved by this factory.
        ''' </summary>
        Public ReadOnly Property FormulationBuilder As IFormulationBuilder Implements IFWBBusinessObjectFactory.FormulationBuilder
            Get
                Return New Global.RnD.FormulaWorkbench.EF.FormulationBuilder(mFactorySession)
            End Get
        End Property

        ''' <summary>The solver is the one 016 loads once per process for the session.</summary>
        Public ReadOnly Property FormulationSolver As IFormulationSolver Implements IFWBBusinessObjectFactory.FormulationSolver
            Get
                ' GetSolver runs on every read with the factory's session. Its result and that
                ' same session both go into a new FormulationSolver, so the wrapper and the solver
                ' lookup work on one session.
                Return New Formulation.FormulationSolver(mFactorySession, BusinessLayer.EF.SolverService.SolverResolver.GetSolver(mFactorySession))
            End Get
        End Property

    End Class

End Namespace
