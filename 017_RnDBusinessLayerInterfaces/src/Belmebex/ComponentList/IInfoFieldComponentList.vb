' Declares how an info field that holds a component list is read and saved. The header and layout
' details are fetched by info field id and version. The components are fetched for one spec
' version and info card node, and updates compare a new list with an old one.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Belmebex.ComponentList

    Public Interface IInfoFieldComponentList
        Function GetHeader(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As ComponentListFullDTO
        Function GetLayoutDetailsOfComponentInfoField(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As List(Of RnD.BusinessLayer.Interfaces.Model.LayoutDetailDTO)
        ''' <summary>
        ''' Takes a full info field DTO rather than its id and node.
        ''' </summary>
        Function GetComponentList(aSpecId As Decimal, aSpecVersion As Decimal, aInfoCardNode As Decimal, aInfoFieldDTO As InfoFieldFullDTO) As List(Of ComponentFullDTO)

        ''' <summary>
        ''' The new list comes before the old one, and the outcome is a Boolean.
        ''' </summary>
        Function UpdateComponents(aInfoField As InfoFieldDTO, aNewComponentList As ComponentListFullDTO,
                                  aOldComponentList As ComponentListFullDTO) As Boolean

        ''' <summary>
        ''' Builds components from generic keys under an optional parent id and its object type.
        ''' </summary>
        Function GetComponentsToAdd(aKeys As List(Of GenericDTOKeys),
                                    aParentComponentId As Decimal?,
                                    aParentObjectType As ObjectType) As List(Of ComponentFullDTO)

        ''' <summary>
        ''' Takes the same six-part key as IBillOfMaterial.IsBomInfofield.
        ''' </summary>
        Function IsComponentListInfoField(aSp As Decimal, aVersion As Decimal, aInfoCard As Decimal, aInfoCardNode As Decimal,
                                          aInfoField As Decimal, aInfoFieldNode As Decimal) As Boolean

    End Interface

End Namespace
