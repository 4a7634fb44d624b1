' Declares info field definitions along with their access rights, attributes and layout
' associations, each keyed by info field id and version. Versioning runs through CreateNewVersion
' and GetEditableVersion, and value lists are read through a LookUpPtrIE. Layout associations are
' kept separately for bom items and bom headers, in line with the two default-layout lookups in
' IBillOfMaterial.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports System

Namespace InfoFieldDefinition

    Public Interface IInfoFieldDefinition

        Function GetHeaders(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As InfoFieldDTO

        Function GetHeader(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As InfoFieldDTO

        Function GetFull(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As InfoFieldFullDTO

        Sub UpdateInfoField(aNewInfoField As InfoFieldFullDTO, aOldInfoField As InfoFieldFullDTO)

        Function GetInfoFieldValueList(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, aLookUpPtr As LookUpPtrIE) As IList(Of ValueListBaseDTO)

        ''' <summary>
        ''' The Global prefix resolves the default DisplayType from the root namespace.
        ''' </summary>
        Function CreateInfoField(Optional aType As DisplayType = Global.RnD.Common.Enums.DisplayType.String_T) As InfoFieldFullDTO

        Function CreateNewVersion(aInfoFieldId As Decimal?, aInfoFieldVersion As Decimal?) As InfoFieldFullDTO

        Function GetEditableVersion(aId As Decimal?) As InfoFieldFullDTO
        ''' <summary>
        ''' Returns a non-nullable Decimal, whereas IInfoFieldLayouts.GetLayoutId returns Decimal?,
        ''' so only the latter can return Nothing.
        ''' </summary>
        Function GetLayoutId(aId As Decimal, aVersion As Decimal) As Decimal

    End Interface


    Public Interface IInfoFieldDefinitionAccessRights

        Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)

        ''' <summary>Saves the access rights: the new list against the old one.</summary>
        Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?)

    End Interface


    Public Interface IInfoFieldDefinitionAttributes

        Function GetHeaders(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As IEnumerable(Of AttributeDTO)

    End Interface

    Public Interface IInfoFieldLayouts
        Function GetBomItemLayoutAssociations(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As List(Of InfoFieldLayoutDTO)
        Function GetBomHeaderLayoutAssociations(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As List(Of InfoFieldLayoutDTO)
        ''' <summary>
        ''' The old associations come first here, the reverse of the new-then-old order used by the
        ''' Update methods.
        ''' </summary>
        Sub UpdateLayoutAssociations(aOldLayoutAssociations As List(Of InfoFieldLayoutDTO), aNewLayoutAssociations As List(Of InfoFieldLayoutDTO))
        ''' <summary>
        ''' Takes a nullable layout id, a default flag and the new info field.
        ''' </summary>
        Sub UpdateInfoFieldLayout(aNewLayoutId As Decimal?, aIsDefault As Boolean, aNewInfoField As InfoFieldFullDTO)
        Function GetLayoutId(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As Decimal?
    End Interface

End Namespace
