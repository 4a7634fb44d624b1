' Declares the mutable state that a template substitution is evaluated against. It holds one
' settable slot per entity DTO kind, a read-only dictionary of callable functions keyed by name, a
' factory for context providers and a database connection. Add accepts any ISubstitutable object.
Imports RnD.Common.SubstitutionSyntax
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SubstitutionSyntax
    Public Interface ISubstitutionEvaluationContext

        Property Request() As RequestFullDTO
        Property Specification() As SpecificationFullDTO
        Property Sample() As SampleFullDTO
        Property ParameterGroup() As ParameterGroupFullDTO
        Property Parameter() As ParameterFullDTO
        Property Method() As MethodFullDTO
        Property User() As UserFullDTO
        Property Plate() As PlateFullDTO
        Property SchedulerEvent() As SchedulerEventFullDTO
        Property TaskDefinition() As TaskDefinitionFullDTO
        Property BomItem() As BillOfMaterialItemFullSubstitutionDTO

        ''' <summary>
        ''' Each value is an IVbFunction, which pairs a parent object with a reflected method and
        ''' its parameters.
        ''' </summary>
        ReadOnly Property Functions() As Dictionary(Of String, IVbFunction)

        Sub Add(aObject As ISubstitutable)

        Property ContextProviderFactory As ContextProvider.ISubstitutionContextFactory

        Property DatabaseContext As RnD.Model.EF.RnDConnection

    End Interface
End Namespace
