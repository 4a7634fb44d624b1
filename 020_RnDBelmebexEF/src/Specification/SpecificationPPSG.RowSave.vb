' Saves one specification parameter row and its cells from a parameter DTO. AddOrUpdatePpsgRow
' maps the DTO into a row stub and attribute stubs, attaches the possible dynamic attributes and
' the unit, then hands them to CreateOrUpdatePpsgRow. That method creates or updates the row
' itself, then walks the layout columns and writes one cell per column, handling value, attribute
' and dynamic attribute columns differently. The result reports whether the row or any cell
' changed.
Imports AutoMapper
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.ValueObjects
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF

Namespace Specification
  Partial Public Class SpecificationPPSG
    Inherits PPSGInfoFieldBase(Of SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord, RndvSpIiPpsgAu, RndvSpIiPpsgRow, SpPpsgRowStub)
    Implements ISpecificationPPSG


    Protected Overrides Function CreateOrUpdatePpsgRow(aPpsgRowStub As SpPpsgRowStub, aPpsgRowAttributes As List(Of PPSGAttributeStub), aLayoutFields As List(Of PPSGLayoutColumnDTO), aRowHistorySetter As IHistorySetter) As CreateOrUpdateRowResult(Of RndvSpIiPpsgRow)

      ' The row is saved before its cells, because each cell is written against found.Row.
      Dim found = CreateOrUpdateRowInternal(aPpsgRowStub, aRowHistorySetter)
      ' Cells on a freshly created row get the "new" history setter; cells on an existing row get
      ' the "update" one.
      Dim cellHistorySetter As IHistorySetter = If(found.IsNew, NewCellHistorySetter, UpdateCellHistorySetter)

      For Each layoutFieldOrig In aLayoutFields
        If layoutFieldOrig.IsValueField Then
          Dim lFieldName As String = layoutFieldOrig.GetFieldNameFromLayout()
          If IsValueField(lFieldName) Then
            Dim success As Boolean = Me.CreateOrUpdatePpsgCell(found.Row, aPpsgRowStub, layoutFieldOrig, lFieldName, cellHistorySetter)
            ' The flag is sticky: one changed cell marks the whole row as updated, and a later
            ' unchanged cell cannot reset it.
            found.IsUpdated = found.IsUpdated OrElse success
          End If
        ElseIf layoutFieldOrig.IsAttributeField Then
          ' The layout field name of an attribute column holds the attribute sequence number, so
          ' Integer.Parse throws if it is not numeric.
          Dim attributeSequence As Integer = Integer.Parse(layoutFieldOrig.GetFieldNameFromLayout())
          Dim attributeType As String = GetAttributeColumnType(attributeSequence)
          ' Attribute columns with no matching attribute on this row are skipped and leave no
          ' cell.
          If aPpsgRowAttributes.Any(Function(x) x.AU_SEQ = attributeSequence) Then
            Dim currentAttr = aPpsgRowAttributes.
              Where(Function(x) x.AU_SEQ = attributeSequence).
              OrderBy(Function(x) x.AU_SEQ)
            Dim firstAttr = currentAttr.FirstOrDefault()
            Dim success As Boolean = False
            success = Me.CreateOrUpdatePpsgCell(found.Row, firstAttr, layoutFieldOrig, attributeType, cellHistorySetter)
            found.IsUpdated = found.IsUpdated OrElse success
          End If
        ElseIf layoutFieldOrig.IsDynamicAttributeField Then
          Dim dynamicAttributeSequence = layoutFieldOrig.GetDynamicAttributeOrderNumber()
          ' A Decimal initialised with Nothing is 0, so if no dynamic attribute has this sequence,
          ' attributes with AU = 0 are looked up.
          Dim VALU_AU_ID As Decimal = Nothing
          If aPpsgRowStub.DYNAMIC_ATTRIBUTES.Any(Function(x) x.SEQ = dynamicAttributeSequence) Then
            VALU_AU_ID = aPpsgRowStub.DYNAMIC_ATTRIBUTES.FirstOrDefault(Function(x) x.SEQ = dynamicAttributeSequence).AU_ID
          End If
          Dim attributeType As String = GetDynamicAttributeColumnType(VALU_AU_ID, dynamicAttributeSequence)
          Dim currentAttr = aPpsgRowAttributes.
              Where(Function(x) x.AU = VALU_AU_ID).
              OrderBy(Function(x) x.AU_SEQ)
          Dim firstAttr = currentAttr.FirstOrDefault()
          ' If no attribute matches the dynamic attribute's AU_ID, the column is skipped.
          If firstAttr IsNot Nothing Then
            Dim success As Boolean = Me.CreateOrUpdatePpsgCell(found.Row, firstAttr, layoutFieldOrig, attributeType, cellHistorySetter)
            found.IsUpdated = found.IsUpdated OrElse success
          End If
        End If
      Next

      Return found
    End Function

    Protected Overrides Function AddOrUpdatePpsgRow(aNewSpec As ParameterPPSGFullDTO, aParent As InfoFieldDTO, aLayoutColumns As List(Of PPSGLayoutColumnDTO), aRowHistorySetter As IHistorySetter, Optional aLayoutDetails As List(Of LayoutDetailDTO) = Nothing) As Boolean

      Dim row = ParameterSpecSetAssembler.Map(aNewSpec, aParent)
      Dim lAttributes = ParameterAttributeAssembler.Map(aNewSpec.Attributes.ToList())

      ' DYNAMIC_ATTRIBUTES must be filled here, before CreateOrUpdatePpsgRow, because its dynamic
      ' attribute branch reads them from the row stub.
      row.DYNAMIC_ATTRIBUTES = DynamicAttributeUtils.GetPossibleDynamicAttributesForParameter(Me.Session, aParent, aNewSpec.ParameterDefinition.Value, aNewSpec.Sequence)
      row.UNIT = UnitPropertyHandler.GetUnitMainProperty(aNewSpec.Unit)
      Dim result = CreateOrUpdatePpsgRow(row, lAttributes, aLayoutColumns, aRowHistorySetter)
      ' Only the change flag is returned; the saved row is not.
      Return result.IsUpdated
    End Function


  End Class
End Namespace
