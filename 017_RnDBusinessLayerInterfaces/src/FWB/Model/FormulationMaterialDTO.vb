' Defines a formulation material as a node in a tree of materials, with lists of parameters,
' calculated parameters, components, rolled-up components, attributes and prices, plus child
' materials. There are two ways to build one. The parameterless constructor is the one Newtonsoft
' uses for JSON, and it only creates empty lists. The other constructor builds the node from a
' bill-of-material explosion item, links it to an optional parent and sets its quantity
' calculator. Both constructors leave every list non-null, so callers can add items without
' checking for Nothing first.
Imports System.Globalization
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Attributes

Namespace FWB.Model
<HasUpshotModel("Validation.FormulationMaterial")>
<YAXLib.YAXSerializeAsAttribute("FormulationMaterial")>
Public Class FormulationMaterialDTO
    Inherits FormulationMaterialHeaderDTO
    Implements IHasSpecificationAndChildMaterials(Of FormulationMaterialDTO)
    Implements IHasQuantitiesIdentifiersParentAndChildren(Of FormulationMaterialDTO, FormulationMaterialDTO)

    ''' <summary>
    ''' One list serves as the Children member of both interfaces, so code working through either
    ''' interface sees the same child materials.
    ''' </summary>
    Public Property Children As List(Of FormulationMaterialDTO) Implements IHasSpecificationAndChildMaterials(Of FormulationMaterialDTO).Children, IHasQuantitiesIdentifiersParentAndChildren(Of FormulationMaterialDTO, FormulationMaterialDTO).Children

    ''' <summary>
    ''' YAXLib writes each entry as a Parameter element, serializing its members recursively, and
    ''' reads them back into a List of FormulationParameterDTO; the other annotated lists below
    ''' follow the same pattern.
    ''' </summary>
    <YAXLib.YAXCollection(YAXLib.YAXCollectionSerializationTypes.Recursive, EachElementName := "Parameter"), YAXLib.YAXDeserializeInto(GetType(List(Of FormulationParameterDTO)))>
    Public Property Parameters As List(Of FormulationParameterDTO)
    <YAXLib.YAXCollection(YAXLib.YAXCollectionSerializationTypes.Recursive, EachElementName := "CalculatedParameter"), YAXLib.YAXDeserializeInto(GetType(List(Of FormulationCalculatedParameterDTO)))>
    Public Property CalculatedParameters As List(Of FormulationCalculatedParameterDTO)
    Public Property Components As List(Of FormulationComponentDTO)
    Public Property RolledupComponents As List(Of FormulationRolledupComponentDTO)
    <YAXLib.YAXCollection(YAXLib.YAXCollectionSerializationTypes.Recursive, EachElementName := "Attribute"), YAXLib.YAXDeserializeInto(GetType(List(Of FormulationAttributeDTO)))>
    Public Property Attributes As List(Of FormulationAttributeDTO)
    Public Property ImageLink As String
    <YAXLib.YAXCollection(YAXLib.YAXCollectionSerializationTypes.Recursive, EachElementName := "Price"), YAXLib.YAXDeserializeInto(GetType(List(Of FormulationPriceDTO)))>
    Public Property Prices As List(Of FormulationPriceDTO)


    <JsonConstructor>
    Public Sub New()
        Children = New List(Of FormulationMaterialDTO)

        Parameters = New List(Of FormulationParameterDTO)
        CalculatedParameters = New List(Of FormulationCalculatedParameterDTO)
        Attributes = New List(Of FormulationAttributeDTO)

        Components = New List(Of FormulationComponentDTO)
        RolledupComponents = New List(Of FormulationRolledupComponentDTO)

        Prices = New List(Of FormulationPriceDTO)
    End Sub

    ''' <summary>
    ''' aRQ becomes Request and aUniqueID becomes MaterialUniqueID, and the calculator is set before
    ''' any value is copied from the explosion item.
    ''' </summary>
    Public Sub New(aRQ As Decimal, aBomItemExplosion As BillOfMaterialExplosionItemDTO, aUniqueID As Decimal, Optional aParentMat As FormulationMaterialDTO = Nothing, Optional aQtyCalculator As IFormulationQuantityCalculations = Nothing)
        Request = aRQ
        MaterialUniqueID = aUniqueID
        SetQuantityCalculator(aQtyCalculator)

        Specification = aBomItemExplosion.ComponentSp
        SpecificationUniqueId = aBomItemExplosion.ComponentUniqueId
        ' A missing component version becomes 0, so ComponentSpVersion Nothing gives
        ' SpecificationVersion 0, while 3 gives 3.
        SpecificationVersion = If(aBomItemExplosion.ComponentSpVersion.HasValue, aBomItemExplosion.ComponentSpVersion.Value, 0)
        MaterialValue = aBomItemExplosion.ComponentMaterialValue
        Description = aBomItemExplosion.ComponentDescription
        Order = aBomItemExplosion.ItemNumber
        ' A root material gets ParentUniqueId 0 and no Parent reference; otherwise it keeps both
        ' the parent's MaterialUniqueID and the parent object itself.
        If (aParentMat Is Nothing) Then
            ParentUniqueId = 0
        Else
            ParentUniqueId = aParentMat.MaterialUniqueID
            Parent = aParentMat

        End If
        Level = aBomItemExplosion.BomLevel
        Unit = aBomItemExplosion.Unit
        ' The quantity is converted with the invariant culture, and a missing quantity is stored
        ' as 0 rather than left unset.
        If (aBomItemExplosion.Quantity.HasValue) Then
            Quantity = Convert.ToDouble(aBomItemExplosion.Quantity, CultureInfo.InvariantCulture)
        Else
            Quantity = 0
        End If
        IsMakeUp = aBomItemExplosion.MakeUp

        ' The lists are created here as well because this constructor does not chain to the
        ' parameterless one.
        Children = New List(Of FormulationMaterialDTO)

        Parameters = New List(Of FormulationParameterDTO)
        CalculatedParameters = New List(Of FormulationCalculatedParameterDTO)
        Attributes = New List(Of FormulationAttributeDTO)

        Components = New List(Of FormulationComponentDTO)
        RolledupComponents = New List(Of FormulationRolledupComponentDTO)

        Prices = New List(Of FormulationPriceDTO)

    End Sub
    ''' <summary>
    ''' This is a fixed tag with no setter, and it does not depend on instance state.
    ''' </summary>
    Public ReadOnly Property ObjectType As ObjectType
        Get
            Return ObjectType.FormulationMaterial
        End Get
    End Property
End Class
End Namespace
