' Fills the Attributes list of formulation materials for deployment layouts, combining
' specification attributes with bill-of-material attributes. Both LoadAttributes overloads fetch
' the attribute definitions once and gather values from the specifications. The single-material
' overload also gathers values from a BOM explosion item. Each overload then calls
' BuildSpecificationAttributes before BuildBoMAttributes on the same material. Each build step
' creates one FormulationAttributeDTO per requested attribute id, either from a matching value or
' from InitAttributeToDefault, which can be guided by the same attribute on a sync material. The
' InitAttribute overloads copy the value and give the attribute the next free sequence number
' within its material.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.FWB.Model.AttributeMappings
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.FormulaEvaluator.NCalc.Functions
Imports RnD.FormulaWorkbench.Common
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.Model.EF
Imports System.Text.RegularExpressions
Imports RnD.BusinessLayer.Interfaces.FWB


Namespace Formulation
    Partial Public Class FormulationMaterials
        Inherits FWBBusinessObject
        Implements IFormulationMaterials

        ''' <summary>
        ''' Loads the RndvAu rows for the requested ids and materializes them with ToList, so the
        ''' grouping runs in memory. When several rows share an AU, only the first is kept, and it
        ''' is mapped to an AttributeDTO keyed by that AU. An id with no row is absent from the
        ''' result, but the Build methods index the result by every requested id, so each id passed
        ''' here is expected to exist.
        ''' </summary>
        Private Function GetAttributesDefinitions(aAttributesIds As List(Of Decimal)) As Dictionary(Of Decimal, AttributeDTO)
            Dim result As New Dictionary(Of Decimal, AttributeDTO)

            Dim listOfAttributes = From attr In Session.Context.RndvAu.Where(Function(x) aAttributesIds.Contains(x.AU)).ToList() Group By attr.AU Into Group Let defi = Group.First() Select defi

            For Each AttributeById As RndvAu In listOfAttributes
                Dim at = New AttributeDTO()
                CustomMapper.Map(AttributeById, at)
                result.Add(AttributeById.AU, at)
            Next

            Return result
        End Function

#Region "Load attributes"

        ''' <summary>
        ''' Loads attributes for a list of materials only when the layout is of deployment type; a
        ''' null or other layout leaves the materials untouched. Specification attributes are
        ''' rebuilt for each material alone, without recursion into children. The BoM call gets no
        ''' parent and an empty value list, so each BoM attribute here is built from its default.
        ''' </summary>
        Private Sub LoadAttributes(aMaterials As List(Of FormulationMaterialDTO), aFormulationLayout As FormulationLayoutDTO, aSpecList As List(Of SpecValues))

            If aFormulationLayout IsNot Nothing AndAlso aFormulationLayout.LayoutType = LayoutType.Deployment Then

                Dim listOfAttributesToLoad = GetAttributesToLoad(aFormulationLayout)
                Dim syncAttributesToLoad = New List(Of RndvBomItemAu)

                If listOfAttributesToLoad.HasAny() Then

                    Dim listOfAttributesDefinition = GetAttributesDefinitions(listOfAttributesToLoad.GetAllUnique())

                    Dim allAttributesFromSpecs As IQueryable(Of AttributeDTO) = Specification.GetAttributeValuesFromSpecs(aSpecList, listOfAttributesToLoad.MaterialAttributes, True)

                    For Each m In aMaterials

                        ' Runs first because reinit True replaces the Attributes list, while the
                        ' BoM call after it appends; swapping the two calls would discard the BoM
                        ' entries.
                        BuildSpecificationAttributes(m, listOfAttributesToLoad.MaterialAttributes, listOfAttributesDefinition, allAttributesFromSpecs, False, True)

                        BuildBoMAttributes(m, Nothing, listOfAttributesToLoad.BoMAttributes, listOfAttributesDefinition, syncAttributesToLoad, False, False)

                    Next

                End If

            End If

        End Sub


        ''' <summary>
        ''' Single-material variant that also walks the material's children and can align each
        ''' attribute with a sync material. BoM values come from the explosion item when one is
        ''' given; otherwise the empty list makes every BoM attribute take its default.
        ''' </summary>
        Private Sub LoadAttributes(aResultMat As FormulationMaterialDTO, aFormulationLayout As FormulationLayoutDTO, aSpecList As List(Of SpecValues), aExplosionItem As BillOfMaterialExplosionItemDTO, Optional aSyncMaterial As FormulationMaterialDTO = Nothing)

            If aFormulationLayout IsNot Nothing AndAlso aFormulationLayout.LayoutType = LayoutType.Deployment Then
                ' verifies if the type of formulation is deployment type 

                Dim listOfAttributesToLoad = GetAttributesToLoad(aFormulationLayout)

                If listOfAttributesToLoad.HasAny() Then
                    Dim listOfAttributesDefinition = GetAttributesDefinitions(listOfAttributesToLoad.GetAllUnique())

                    Dim materialAttributeFromSpecs As IQueryable(Of AttributeDTO) = Specification.GetAttributeValuesFromSpecs(aSpecList, listOfAttributesToLoad.MaterialAttributes, False)

                    Dim bomAttributeFromBoM As List(Of RndvBomItemAu)
                    If aExplosionItem IsNot Nothing Then
                        bomAttributeFromBoM = Specification.GetAttributeValuesFromBoM(aExplosionItem, listOfAttributesToLoad.BoMAttributes)
                    Else
                        bomAttributeFromBoM = New List(Of RndvBomItemAu)
                    End If

                    BuildSpecificationAttributes(aResultMat, listOfAttributesToLoad.MaterialAttributes, listOfAttributesDefinition, materialAttributeFromSpecs, , True, aSyncMaterial)

                    ' Called with no parent, so the root material itself takes default BoM
                    ' attributes; only descendants, which receive a parent during recursion, look
                    ' up values in bomAttributeFromBoM. Recursion is on by default and the list is
                    ' not reset, so these entries follow the specification ones.
                    BuildBoMAttributes(aResultMat, Nothing, listOfAttributesToLoad.BoMAttributes, listOfAttributesDefinition, bomAttributeFromBoM, , False, aSyncMaterial)

                End If

            End If

        End Sub


        ''' <summary>
        ''' Appends one Specification-type attribute per id in aAttributeList, in list order, after
        ''' optionally resetting the list. With recursion on, each child gets the same ids,
        ''' definitions, values and reinit flag, and is paired with the sync child that has the same
        ''' MaterialUniqueID, or with none.
        ''' </summary>
        Private Sub BuildSpecificationAttributes(aMaterial As FormulationMaterialDTO, aAttributeList As List(Of Decimal), aAttributeDefinitionList As Dictionary(Of Decimal, AttributeDTO), aAttributeFromSpecs As IQueryable(Of AttributeDTO), Optional aDoRecursive As Boolean = True, Optional aReinitCollection As Boolean = False, Optional aSyncMaterial As FormulationMaterialDTO = Nothing)

            If aMaterial.Attributes Is Nothing OrElse aReinitCollection Then
                aMaterial.Attributes = New List(Of FormulationAttributeDTO)
            End If

            For Each attributeId In aAttributeList
                Dim ext As AttributeDTO = ReturnAttributeBasedOnSpec(aMaterial, attributeId, aAttributeFromSpecs)
                Dim defi As AttributeDTO = aAttributeDefinitionList(attributeId)

                Dim nAttribute As New FormulationAttributeDTO
                Dim syncAttribute As FormulationAttributeDTO = Nothing
                If aSyncMaterial IsNot Nothing Then
                    syncAttribute = FindAttribute(aSyncMaterial.Attributes, attributeId, FormulationAttributeType.Specification)
                End If

                ' A specification value is used only when it is non-empty; a missing or empty
                ' value falls back to the default, which can draw on the sync attribute.
                If ext IsNot Nothing AndAlso Not String.IsNullOrEmpty(ext.Value) Then
                    'Add attribute if not exists
                    InitAttribute(aMaterial, ext, nAttribute, defi, FormulationAttributeType.Specification)
                Else
                    'Add attribute by default
                    InitAttributeToDefault(aMaterial, defi, nAttribute, FormulationAttributeType.Specification, syncAttribute)
                End If

                ' When the format starts with c or C and no original value was set, the current
                ' value becomes the original; for example, format "C2", value "10" and
                ' OriginalValue Nothing give OriginalValue "10".
                If nAttribute.OriginalValue Is Nothing AndAlso Not String.IsNullOrEmpty(nAttribute.Format) AndAlso nAttribute.Format.ToLower().StartsWith("c") Then
                    nAttribute.OriginalValue = nAttribute.Value
                End If

                aMaterial.Attributes.Add(nAttribute)
            Next

            If aDoRecursive Then

                For Each mat In aMaterial.Children
                    Dim syncMat As FormulationMaterialDTO = If(aSyncMaterial IsNot Nothing, aSyncMaterial.Children.FirstOrDefault(Function(m) m.MaterialUniqueID = mat.MaterialUniqueID), Nothing)
                    BuildSpecificationAttributes(mat, aAttributeList, aAttributeDefinitionList, aAttributeFromSpecs, aDoRecursive, aReinitCollection, syncMat)
                Next

            End If

        End Sub

        ''' <summary>
        ''' Appends one BillOfMaterial-type attribute per id, like the specification builder, but
        ''' looks up values only when a parent is given, which is the case for descendants of the
        ''' first call.
        ''' </summary>
        Private Sub BuildBoMAttributes(aMaterial As FormulationMaterialDTO, aParent As FormulationMaterialDTO, aAttributeList As List(Of Decimal), aAttributeDefinitionList As Dictionary(Of Decimal, AttributeDTO), aAttributesFromBoM As List(Of RndvBomItemAu), Optional aDoRecursive As Boolean = True, Optional aReinitCollection As Boolean = False, Optional aSyncMaterial As FormulationMaterialDTO = Nothing)

            If aMaterial.Attributes Is Nothing OrElse aReinitCollection Then
                aMaterial.Attributes = New List(Of FormulationAttributeDTO)
            End If

            For Each attributeId In aAttributeList

                Dim ext As RndvBomItemAu = Nothing
                Dim defi As AttributeDTO = aAttributeDefinitionList(attributeId)

                If aParent IsNot Nothing Then
                    ' The lookup matches on attribute id only, so every descendant in one call
                    ' receives the same BoM row for a given id.
                    ext = aAttributesFromBoM.FirstOrDefault(Function(x) x.AU = attributeId)
                End If

                Dim nAttribute As New FormulationAttributeDTO
                Dim syncAttribute As FormulationAttributeDTO = Nothing
                If aSyncMaterial IsNot Nothing Then
                    syncAttribute = FindAttribute(aSyncMaterial.Attributes, attributeId, FormulationAttributeType.BillOfMaterial)
                End If

                If ext IsNot Nothing AndAlso Not String.IsNullOrEmpty(ext.VALUE) Then
                    'Add attribute if not exists
                    InitAttribute(aMaterial, ext, nAttribute, defi, FormulationAttributeType.BillOfMaterial)
                Else
                    'Add attribute by default
                    InitAttributeToDefault(aMaterial, defi, nAttribute, FormulationAttributeType.BillOfMaterial, syncAttribute)
                End If

                aMaterial.Attributes.Add(nAttribute)

            Next

            If aDoRecursive Then

                ' Counts, per specification, how many children have been paired so far, so that
                ' the nth child with a given specification is paired with the nth sync child with
                ' that specification. For example, children A(S), B(S) and C(T) against sync
                ' children S1, S2 and T1 give A-S1, B-S2 and C-T1. With only S1 in the sync
                ' material, B gets no sync material and the count stays at 1.
                Dim dictOfSpecsChildren As New Dictionary(Of Decimal, Integer)
                For Each mat In aMaterial.Children

                    Dim index As Integer = 0
                    Dim syncMat As FormulationMaterialDTO = Nothing

                    If dictOfSpecsChildren.TryGetValue(mat.Specification, index) Then
                        Dim syncSameSpecChildren As List(Of FormulationMaterialDTO) = If(aSyncMaterial IsNot Nothing, aSyncMaterial.Children.Where(Function(m) m.Specification = mat.Specification).ToList(), Nothing)
                        ' index + 1 <= Count checks that an nth match exists; the counter advances
                        ' only when a match is taken.
                        If syncSameSpecChildren IsNot Nothing AndAlso index + 1 <= syncSameSpecChildren.Count Then
                            syncMat = syncSameSpecChildren(index)
                            index += 1
                            dictOfSpecsChildren(mat.Specification) = index
                        End If
                    Else
                        syncMat = If(aSyncMaterial IsNot Nothing, aSyncMaterial.Children.FirstOrDefault(Function(m) m.Specification = mat.Specification), Nothing)
                        index = 1
                        dictOfSpecsChildren.Add(mat.Specification, index)
                    End If

                    BuildBoMAttributes(mat, aMaterial, aAttributeList, aAttributeDefinitionList, aAttributesFromBoM, aDoRecursive, aReinitCollection, syncMat)
                Next

            End If

        End Sub

        ''' <summary>
        ''' Scans the specification values in order and returns the first whose parent specification
        ''' and version equal the material's and whose id is the requested attribute; returns
        ''' Nothing when none matches.
        ''' </summary>
        Private Function ReturnAttributeBasedOnSpec(aMat As FormulationMaterialDTO, aAttributeID As Decimal, aAttributeFromSpecs As IQueryable(Of AttributeDTO)) As AttributeDTO
            ' Try to get the attribute from specifications
            For Each attr As AttributeDTO In aAttributeFromSpecs
                If attr.ParentId = aMat.Specification AndAlso attr.ParentVersion = aMat.SpecificationVersion AndAlso attr.ID = aAttributeID Then
                    Return attr
                End If
            Next
            Return Nothing
        End Function

#End Region

#Region "InitAttribute"

        ''' <summary>
        ''' Fills the new attribute from a specification value. The id and version are read through
        ''' .Value, so both must be set. The format falls back to the definition's when the
        ''' specification gives none, and the value list and original value are copied as they are.
        ''' </summary>
        Private Sub InitAttribute(aMat As FormulationMaterialDTO, aAttributeFromSpec As AttributeDTO, ByRef aNewAttribute As FormulationAttributeDTO, aAttributeDefinition As AttributeDTO, aType As FormulationAttributeType)
            ' A get last added attribute sequence that is incremented
            ' And ready to be used on the next one that is going to be added
            ' This works as new order of the attribute added before saving 
            ' in the database to assure that every attribute has an order
            ' sequence that is not repeated.
            With aNewAttribute
                .Request = aMat.Request
                .MaterialUniqueID = aMat.MaterialUniqueID
                .AttributeId = aAttributeFromSpec.ID.Value
                .AttributeVersion = aAttributeFromSpec.ObjectVersion.Value
                ' For example, existing sequences 1, 2 and 5 give 6, and an empty list gives 1;
                ' the new attribute is added to the list only after this call, so it does not
                ' count itself.
                .AttributeSequence = If(aMat.Attributes.Count <> 0, aMat.Attributes.Max(Function(x) x.AttributeSequence) + 1, 1)
                .Format = If(String.IsNullOrEmpty(aAttributeFromSpec.Format), aAttributeDefinition.Format, aAttributeFromSpec.Format)
                .Value = aAttributeFromSpec.Value
                .ValueList = aAttributeFromSpec.ValueList
                .ValueListType = aAttributeFromSpec.ValueListType
                .Type = aType
                .OriginalValue = aAttributeFromSpec.OriginalValue
            End With
        End Sub

        ''' <summary>
        ''' Fills the new attribute from a BoM row: the format always comes from the definition, no
        ''' value list is copied, and the row's value serves as both the current and the original
        ''' value.
        ''' </summary>
        Private Sub InitAttribute(aMat As FormulationMaterialDTO, aAttribute As RndvBomItemAu, ByRef aNewAttribute As FormulationAttributeDTO, aAttributeDefinition As AttributeDTO, aType As FormulationAttributeType)
            ' A get last added attribute sequence that is incremented
            ' And ready to be used on the next one that is going to be added
            ' This works as new order of the attribute added before saving 
            ' in the database to assure that every attribute has an order
            ' sequence that is not repeated.
            With aNewAttribute
                .Request = aMat.Request
                .MaterialUniqueID = aMat.MaterialUniqueID
                .AttributeId = aAttribute.AU
                .AttributeVersion = aAttribute.AU_VERSION
                .AttributeSequence = If(aMat.Attributes.Count <> 0, aMat.Attributes.Max(Function(x) x.AttributeSequence) + 1, 1)
                .Value = aAttribute.VALUE
                .Format = aAttributeDefinition.Format
                .Type = aType
                .OriginalValue = aAttribute.VALUE
            End With
        End Sub

#End Region
    End Class
End Namespace
