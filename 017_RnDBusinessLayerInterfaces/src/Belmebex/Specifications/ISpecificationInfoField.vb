' Declares the operations for reading and changing the info fields of a specification, addressed
' by specification id, version and info card node number. Reads return either a queryable of full
' DTOs or a single full DTO, and writes take the new and the old state side by side.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Belmebex.Specifications
''' <summary>
''' Defines the methods used to manipulate the specification infofields
''' </summary>
Public Interface ISpecificationInfoField

    ''' <summary>
    ''' Gets the info fieldsf full dtos for a given spec, spec version and info card
    ''' </summary>
    ''' <param name="aSpecId"></param>
    ''' <param name="aVersion"></param>
    ''' <param name="aInfoCardNodeNumber"></param>
    ''' <param name="aFetchValueList"></param>
    ''' <returns></returns>
    Function GetLazy(aSpecId As Decimal,
                     aVersion As Decimal,
                     aInfoCardNodeNumber As Decimal,
                     Optional aFetchValueList As Boolean = True) As IQueryable(Of InfoFieldFullDTO)

    ''' <summary>
    ''' This overload narrows the lookup to one info field id and returns a single full DTO instead
    ''' of a queryable; unlike the overload above, it has no value-list flag.
    ''' </summary>
    Function GetLazy(aSpecId As Decimal,
                        aVersion As Decimal,
                        aInfoCardNodeNumber As Decimal,
                        aInfoFieldId As Decimal) As InfoFieldFullDTO

    ''' <summary>
    ''' Takes the new and the old state of one info field, while UpdateInfoFields below takes both
    ''' states for a whole set.
    ''' </summary>
    Sub Update(aNewInfoFieldDTO As InfoFieldDTO, aOldInfoFieldDTO As InfoFieldDTO)

    Sub UpdateInfoFields(aNewInfoFields As IEnumerable(Of InfoFieldDTO),
                                aOldInfoFields As IEnumerable(Of InfoFieldDTO))

    ''' <summary>
    ''' A component list field is addressed by six keys: specification id and version, info field id
    ''' and node, and info card id and node.
    ''' </summary>
    Function GetComponentListInfoField(aSpecId As Decimal,
                                         aVersion As Decimal,
                                         aInfoFieldId As Decimal,
                                         aInfoFieldNode As Decimal,
                                         aInfoCardId As Decimal,
                                         aInfoCardNode As Decimal) As InfoFieldFullDTO

    ''' <summary>
    ''' Uses the same six keys in short form, and aFetchValueList defaults to True, as it does in
    ''' GetLazy.
    ''' </summary>
    Function GetBillOfMaterial(aSp As Decimal, aSpVersion As Decimal, aIc As Decimal, aIcNode As Decimal, aIi As Decimal, aIiNode As Decimal, Optional aFetchValueList As Boolean = True) As BillOfMaterialFullDTO

    Function UpdateInfoFieldDocuments(aNewInfoFieldDto As InfoFieldDTO, aOldInfoFieldDto As InfoFieldDTO) As Boolean
    Function GetBomInfoFields(aSpecId As Decimal, aVersion As Decimal) As IQueryable(Of BillOfMaterialFullDTO)
    ''' <summary>
    ''' Works on EF entities rather than DTOs: it takes an info profile field entity and a version,
    ''' and returns a field definition entity.
    ''' </summary>
    Function GetOverruledInfoFieldDefinition(aIpIe As Global.RnD.Model.EF.RndvIpIe, aVersion As Decimal) As Global.RnD.Model.EF.RndvIe
    ''' <summary>
    ''' Returns pairs of full DTOs built from an original list and a compared list.
    ''' </summary>
    Function CreateMatchingInfoFields(aOriginalInfoFields As List(Of InfoFieldFullDTO), aComparedInfoFields As List(Of InfoFieldFullDTO)) As List(Of KeyValuePair(Of InfoFieldFullDTO, InfoFieldFullDTO))

End Interface

End Namespace
