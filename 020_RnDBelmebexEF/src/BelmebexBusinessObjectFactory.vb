' Gives callers one entry point that creates Belmebex business objects (specifications, materials,
' components, bills of material, units and related info-field objects), all working against the
' same RnD database session. The session passed to the constructor goes to the base factory, and
' every property getter passes the factory's mFactorySession to the constructor of the object it
' builds. No property caches its result, so each read returns a new instance, and two reads never
' share state except through that session. Callers normally work through
' IBelmebexBusinessObjectFactory, which is the only way to reach the four Private members.
#Region " Imports "
Option Explicit On
Option Strict On
#End Region

Public Class BelmebexBusinessObjectFactory
	Inherits BusinessLayer.EF.Factory.BusinessObjectFactory
	Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory

	''' <summary>
	''' The session type is bound to RnD.Model.EF.RnDConnection, so this factory can only be built
	''' over that connection type.
	''' </summary>
	Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
		' The base constructor receives the session; nothing here replaces it later, so every
		' object this factory returns shares the session it was built with.
		MyBase.New(aSession)
	End Sub

	''' <summary>
	''' New takes a type name here, so Specification.Specification resolves to the class in the
	''' Specification namespace rather than to this property of the same name. A new object comes
	''' back on every read, so a caller that needs the same instance twice must keep the reference.
	''' </summary>
	Public ReadOnly Property Specification() As BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.Specification
		Get
			Return New Specification.Specification(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' Like the other getters, this allocates on each access; keep a local variable when calling
	''' several members of the same object.
	''' </summary>
	Public ReadOnly Property SpecificationType() As BusinessLayer.Interfaces.Belmebex.SpecificationType.ISpecificationType Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecificationType
		Get
			Return New SpecificationType.SpecificationType(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' The maintainer object is separate from the one Specification returns, so state set on one is
	''' not seen by the other except through the shared session.
	''' </summary>
	Public ReadOnly Property SpecificationMaintainer() As BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationMaintainer Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecificationMaintainer
		Get
			Return New Specification.SpecificationMaintainer(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' Frame, Material and Component follow the same pattern: the namespace and class names match
	''' the property name, and the session is the only constructor argument.
	''' </summary>
	Public ReadOnly Property Frame() As BusinessLayer.Interfaces.Belmebex.Frame.IFrame Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.Frame
		Get
			Return New Frame.Frame(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property Material() As BusinessLayer.Interfaces.Belmebex.Material.IMaterial Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.Material
		Get
			Return New Material.Material(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' MaterialAttributes and MaterialPlants come from the Material namespace and return separate
	''' instances, not parts of the object Material returns.
	''' </summary>
	Public ReadOnly Property MaterialAttributes() As BusinessLayer.Interfaces.Belmebex.Material.IMaterialAttributes Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.MaterialAttributes
		Get
			Return New Material.MaterialAttributes(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property MaterialPlants() As BusinessLayer.Interfaces.Belmebex.Material.IMaterialPlants Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.MaterialPlants
		Get
			Return New Material.MaterialPlants(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' Component, Allergen, Synonym, Regulation, Group and Function all come from the Component
	''' namespace, each built independently over the shared session.
	''' </summary>
	Public ReadOnly Property Component() As BusinessLayer.Interfaces.Belmebex.Component.IComponent Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.Component
		Get
			Return New Component.Component(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property Allergen() As BusinessLayer.Interfaces.Belmebex.Component.IAllergen Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.Allergen
		Get
			Return New Component.Allergen(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property Synonym() As BusinessLayer.Interfaces.Belmebex.Component.ISynonym Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.Synonym
		Get
			Return New Component.Synonym(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property Regulation() As BusinessLayer.Interfaces.Belmebex.Component.IRegulation Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.Regulation
		Get
			Return New Component.Regulation(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property Group() As BusinessLayer.Interfaces.Belmebex.Component.IGroup Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.Group
		Get
			Return New Component.Group(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' Function is a reserved word in Visual Basic, so the property name needs brackets; the
	''' Implements clause and the qualified class name can use it without them.
	''' </summary>
	Public ReadOnly Property [Function]() As BusinessLayer.Interfaces.Belmebex.Component.IFunction Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.Function
		Get
			Return New Component.Function(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property InfoFieldParameterSpecSet() As BusinessLayer.Interfaces.ISpecificationInfoFieldParameterSpecSet Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.InfoFieldParameterSpecSet
		Get
			' The concrete class comes from the ParameterSpecSet namespace, while its
			' interface lives directly under BusinessLayer.Interfaces rather than under
			' Belmebex.
			Return New ParameterSpecSet.InfoFieldParameterSpecSet(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' The class comes from the ComponentList namespace, which matches its interface's namespace.
	''' </summary>
	Public ReadOnly Property InfoFieldComponentList() As BusinessLayer.Interfaces.Belmebex.ComponentList.IInfoFieldComponentList Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.InfoFieldComponentList
		Get
			Return New ComponentList.InfoFieldComponentList(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' Access rights, attributes, info cards and material for specifications are each created as
	''' their own object from the Specification namespace.
	''' </summary>
	Public ReadOnly Property SpecificationAccessRights() As BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationAccessRights Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecificationAccessRights
		Get
			Return New Specification.SpecificationAccessRights(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property SpecificationAttributes() As BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationAttributes Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecificationAttributes
		Get
			Return New Specification.SpecificationAttributes(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property SpecificationInfoCards() As BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoCards Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecificationInfoCards
		Get
			Return New Specification.SpecificationInfoCards(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property SpecificationMaterial() As BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationMaterial Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecificationMaterial
		Get
			Return New Specification.SpecificationMaterial(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' Declared Private while implementing the interface member, so it can be reached only
	''' through an IBelmebexBusinessObjectFactory reference, not through a variable typed as
	''' this class. Making it Public would add it to the class's own surface.
	''' </summary>
	Private ReadOnly Property BillOfMaterial() As BusinessLayer.Interfaces.Belmebex.BillOfMaterial.IBillOfMaterial Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.BillOfMaterial
		Get
			' The class comes from the Specification namespace even though its interface is under
			' BillOfMaterial.
			Return New Specification.BillOfMaterial(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' Private for the same reason as BillOfMaterial, so code holding a variable typed as this
	''' class cannot read it directly; cast to IBelmebexBusinessObjectFactory first.
	''' </summary>
	Private ReadOnly Property BillOfMaterialExplosion() As BusinessLayer.Interfaces.Belmebex.BillOfMaterial.IBillOfMaterialExplosion Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.BillOfMaterialExplosion
		Get
			Return New Specification.BillOfMaterialExplosion(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' Also Private and reachable only through the interface; the class is in the Specification
	''' namespace while the interface is under BillOfMaterial.
	''' </summary>
	Private ReadOnly Property NutritionalCalculation() As BusinessLayer.Interfaces.Belmebex.BillOfMaterial.INutritionalCalculation Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.NutritionalCalculation
		Get
			Return New Specification.NutritionalCalculation(mFactorySession)
		End Get
	End Property

       ''' <summary>
       ''' The fourth Private interface member, with the same access and namespace arrangement as
       ''' the three above it.
       ''' </summary>
       Private ReadOnly Property ComponentDeclaration() As BusinessLayer.Interfaces.Belmebex.BillOfMaterial.IComponentDeclaration Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.ComponentDeclaration
           Get
               Return New Specification.ComponentDeclaration(mFactorySession)
           End Get
       End Property

	''' <summary>
	''' SpecificationInfoField and SpecificationSpreadSheetInfoField are separate classes, each with
	''' its own interface.
	''' </summary>
	Public ReadOnly Property SpecificationInfoField() As BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoField Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecificationInfoField
		Get
			Return New Specification.SpecificationInfoField(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property SpecificationSpreadSheetInfoField() As BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationSpreadSheetInfoField Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecificationSpreadSheetInfoField
		Get
			Return New Specification.SpecificationSpreadSheetInfoField(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' Info-card attributes and access rights are built as separate objects from the ones
	''' SpecificationInfoCards returns.
	''' </summary>
	Public ReadOnly Property SpecificationInfoCardAttributes() As BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoCardAttributes Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecificationInfoCardAttributes
		Get
			Return New Specification.SpecificationInfoCardAttributes(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property SpecificationInfoCardAccessRights() As BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoCardAccessRights Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecificationInfoCardAccessRights
		Get
			Return New Specification.SpecificationInfoCardAccessRights(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property SpecPPSG() As BusinessLayer.Interfaces.ISpecificationPPSG Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecPPSG
		Get
			' The property name and the class it creates differ, and the interface lives
			' directly under BusinessLayer.Interfaces rather than under Belmebex.
			Return New Specification.SpecificationPPSG(mFactorySession)
		End Get
	End Property

	''' <summary>
	''' The Unit namespace, its Unit class and this property share one name; as with Specification,
	''' New resolves the qualified name to the type.
	''' </summary>
	Public ReadOnly Property Unit() As BusinessLayer.Interfaces.Belmebex.Unit.IUnit Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.Unit
		Get
			Return New Unit.Unit(mFactorySession)
		End Get
	End Property

	Public ReadOnly Property SpecificationParameterSpecSet() As BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationParameterSpecSet Implements BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory.SpecificationParameterSpecSet
		Get
			' Returns a Specification-namespace class, unlike InfoFieldParameterSpecSet, whose
			' class comes from the ParameterSpecSet namespace.
			Return New Specification.SpecificationParameterSpecSet(mFactorySession)
		End Get
	End Property
End Class
