Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common.Enums
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Formulation
Partial Public Class FormulationMaterials
    Inherits FWBBusinessObject

#Region "Saving"

    Private Sub SaveToSpecificationAttributes(ByVal aMaterial As FormulationMaterialDTO)
        If aMaterial.Attributes.Count > 0 Then
            ' Loaded once, so rows added below are not in this list.
            Dim existingAttributeValues As List(Of RndvSpAu) = (From x In Me.Session.Context.RndvSpAu
                Where x.SP = aMaterial.Specification And x.SP_VERSION = aMaterial.SpecificationVersion).ToList()
            ' New rows continue after the highest existing AUSEQ, or start at 1 when there are
            ' none; e.g. existing 1, 2 and 5 give 6, then 7.
            Dim auseq As Decimal = If(existingAttributeValues.Count > 0, existingAttributeValues.Max(Function(x) x.AUSEQ), 0)
            For Each attributeValue As FormulationAttributeDTO In aMaterial.Attributes
                Dim existingAttributeValue As RndvSpAu = Nothing
                ' Only type 0 attributes are written; other types are skipped.
                If attributeValue.Type = 0 Then
                    ' If several rows match, only the one with the lowest AUSEQ is updated.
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

#End Region

End Class
End Namespace
