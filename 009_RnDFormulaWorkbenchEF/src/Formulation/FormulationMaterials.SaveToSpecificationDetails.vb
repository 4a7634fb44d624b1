' Writes a formulation material's edits back to its specification and version, in three
' independent steps: attribute values, bill-of-material items and parameter-grid values. Each step
' reads its rows through Session.Context and updates, adds or removes tracked entities there.
' Attributes are matched on attribute and version, items on component specification, and parameter
' rows on card node, field node, parameter and version. A missing target row is created for
' attributes and bill-of-material items, but skipped for parameters.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common.Enums
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Formulation
Partial Public Class FormulationMaterials
    Inherits FWBBusinessObject

#Region "Saving"

    ''' <summary>
    ''' Only attributes of type MATERIAL_ATTRIBUTE_TYPE are written. A matching row has its VALUE
    ''' overwritten, and an unmatched attribute is appended as a new row.
    ''' </summary>
    Private Sub SaveToSpecificationAttributes(ByVal aMaterial As FormulationMaterialDTO)
        If aMaterial.Attributes.Count > 0 Then
            ' All attribute rows of the specification version are loaded once, so each
            ' per-attribute lookup below runs in memory instead of querying again.
            Dim existingAttributeValues As List(Of RndvSpAu) = (From x In Me.Session.Context.RndvSpAu
                Where x.SP = aMaterial.Specification And x.SP_VERSION = aMaterial.SpecificationVersion).ToList()
            ' New rows continue after the highest existing sequence. For example, existing AUSEQ
            ' values 1, 2 and 5 give two new attributes 6 and 7; with no rows, the first new one
            ' gets 1.
            Dim auseq As Decimal = If(existingAttributeValues.Count > 0, existingAttributeValues.Max(Function(x) x.AUSEQ), 0)
            For Each attributeValue As FormulationAttributeDTO In aMaterial.Attributes
                Dim existingAttributeValue As RndvSpAu = Nothing
                If attributeValue.Type = MATERIAL_ATTRIBUTE_TYPE Then
                    ' When several rows hold the same attribute and version, only the one with the
                    ' lowest AUSEQ is updated.
                    existingAttributeValue = existingAttributeValues.Where(Function(x) x.SP = aMaterial.Specification And x.SP_VERSION = aMaterial.SpecificationVersion And x.AU = attributeValue.AttributeId And x.AU_VERSION = attributeValue.AttributeVersion).OrderBy(Function(x) x.AUSEQ).FirstOrDefault
                    If Not existingAttributeValue Is Nothing Then
                        existingAttributeValue.VALUE = attributeValue.Value
                    Else
                        auseq += 1
                        Dim myNewValue As New RndvSpAu With {.SP = aMaterial.Specification, .SP_VERSION = aMaterial.SpecificationVersion, .AU = attributeValue.AttributeId, .AU_VERSION = attributeValue.AttributeVersion, .AUSEQ = auseq, .VALUE = attributeValue.Value}
                        Me.Session.Context.RndvSpAu.AddFast(Me.Session.Context, myNewValue)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The material's direct children become the items of its specification's bill of material for
    ''' the formulation header's location, alternative and usage: the item of a child's
    ''' specification takes the child's order, version, quantity, unit and make-up flag, a child
    ''' without one gets a new item, and items no child names are removed. Without such a bill of
    ''' material on the specification nothing is written.
    ''' </summary>
    Private Sub SaveToSpecificationBillOfMaterial(ByVal aMaterial As FormulationMaterialDTO, ByVal aFormulationHeader As FormulationBomHeaderDTO)
        ' With no header or no children the method returns early, so existing items are left as
        ' they are rather than all being removed.
        If aFormulationHeader Is Nothing OrElse aMaterial.Children Is Nothing OrElse aMaterial.Children.Count = 0 Then Return
        Dim lHeader As RndvBomHeader = Session.Context.RndvBomHeader.FirstOrDefault(Function(x) x.SP = aMaterial.Specification AndAlso x.SP_VERSION = aMaterial.SpecificationVersion AndAlso
                                                                                       x.LO = aFormulationHeader.Location AndAlso x.ALTERNATIVE = aFormulationHeader.Alternative AndAlso x.BOM_USAGE = aFormulationHeader.BomUsage)
        If lHeader Is Nothing Then
            Log.Warn($"No bill of material for specification {aMaterial.Specification}[{aMaterial.SpecificationVersion}] at location {aFormulationHeader.Location}. Nothing to do")
            Return
        End If

        ' Items must also match the header's ICNODE and IINODE, which keeps items of other
        ' info-card nodes out of both the reuse and the removal below.
        Dim lItems As List(Of RndvBomItem) = Session.Context.RndvBomItem.Where(Function(x) x.SP = lHeader.SP AndAlso x.SP_VERSION = lHeader.SP_VERSION AndAlso x.LO = lHeader.LO AndAlso
                                                                                    x.ALTERNATIVE = lHeader.ALTERNATIVE AndAlso x.BOM_USAGE = lHeader.BOM_USAGE AndAlso x.ICNODE = lHeader.ICNODE AndAlso x.IINODE = lHeader.IINODE).ToList()
        Dim lKept As New List(Of RndvBomItem)
        For Each lChild In aMaterial.Children
            ' Excluding kept items lets repeated components map to distinct rows. Two children of
            ' specification X with one existing X item reuse that item for the first and create a
            ' new item for the second.
            Dim lItem = lItems.FirstOrDefault(Function(x) x.COMPONENT_SP = lChild.Specification AndAlso Not lKept.Contains(x))
            If lItem Is Nothing Then
                lItem = New RndvBomItem With {.SP = lHeader.SP, .SP_VERSION = lHeader.SP_VERSION, .LO = lHeader.LO, .ALTERNATIVE = lHeader.ALTERNATIVE, .BOM_USAGE = lHeader.BOM_USAGE,
                                              .IC = lHeader.IC, .ICNODE = lHeader.ICNODE, .II = lHeader.II, .IINODE = lHeader.IINODE,
                                              .COMPONENT_SP = lChild.Specification, .COMPONENT_LOCATION = lHeader.LO}
                Session.Context.RndvBomItem.Add(lItem)
            End If
            lItem.ITEM_NUMBER = lChild.Order
            lItem.COMPONENT_VERSION = lChild.SpecificationVersion
            ' The conversion uses the invariant culture, so the stored quantity does not depend on
            ' the current thread's culture.
            lItem.QUANTITY = Convert.ToDecimal(lChild.Quantity, Globalization.CultureInfo.InvariantCulture)
            lItem.UOM = lChild.Unit
            lItem.MAKE_UP = lChild.IsMakeUp
            lKept.Add(lItem)
        Next
        ' Every item not claimed by a child is deleted. Items A, B and C with children A and B
        ' remove C. The list is materialized before the loop starts.
        For Each lItem In lItems.Where(Function(x) Not lKept.Contains(x)).ToList()
            Session.Context.RndvBomItem.Remove(lItem)
        Next
    End Sub

    ''' <summary>
    ''' Each parameter value of the material (its resolved quantity, under the column its header
    ''' names) is written to the specification's parameter row of the same parameter in the
    ''' parameter grid field the parameter came from.
    ''' </summary>
    Private Sub SaveToSpecificationParameters(ByVal aMaterial As FormulationMaterialDTO)
        If aMaterial.Parameters Is Nothing OrElse aMaterial.Parameters.Count = 0 Then Return
        ' Grouping puts every column value of one parameter row together, so each row is looked up
        ' and written once.
        For Each lGroup In aMaterial.Parameters.GroupBy(Function(x) New With {Key x.InfoCardNode, Key x.InfoFieldNode, Key x.ParameterID, Key x.ParameterVersion})
            Dim lKey = lGroup.Key
            Dim lRow As RndvSpIiPpsgRow = Session.Context.RndvSpIiPpsgRow.FirstOrDefault(Function(x) x.SP = aMaterial.Specification AndAlso x.SP_VERSION = aMaterial.SpecificationVersion AndAlso
                                                                                         x.ICNODE = lKey.InfoCardNode AndAlso x.IINODE = lKey.InfoFieldNode AndAlso x.PR = lKey.ParameterID AndAlso x.PR_VERSION = lKey.ParameterVersion)
            ' A parameter with no existing row on the specification is skipped, and no row is
            ' created for it.
            If lRow Is Nothing Then Continue For
            ' Each value is passed as a pair of column header and resolved quantity, and a null
            ' quantity is passed through unchanged.
            PPSG.SaveToSpecificationParameter(lRow, lGroup.Select(Function(x) New KeyValuePair(Of String, Double?)(x.Header, x.ResolvedQuantity)).ToList())
        Next
    End Sub

#End Region

End Class
End Namespace
