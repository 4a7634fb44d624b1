' Builds and prepares the PPSG rows, layout links and attribute links that a specification info
' item needs, using parameter DTOs and layout column definitions as input.
' CreateSpecBasedOnConfigPpsgRow turns one parameter into a row and passes it to the inherited
' CreateOrUpdatePpsgRow. AddPpsgLayout and GetAttributesFromLayoutFields create the companion
' records, keyed by the info field's SP, SP_VERSION, ICNODE and IINODE. The class is partial and
' inherits from PPSGInfoFieldBase, which calls these overrides.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Repositories
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
    Partial Public Class SpecificationPPSG
        Inherits PPSGInfoFieldBase(Of SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord, RndvSpIiPpsgAu, RndvSpIiPpsgRow, SpPpsgRowStub)
        Implements ISpecificationPPSG

        ''' <summary>
        ''' Maps the parameter into a row stub with the given sequence, copies its descriptions,
        ''' maps its attributes, then creates or updates the row using the history setter for new
        ''' rows.
        ''' </summary>
        Private Function CreateSpecBasedOnConfigPpsgRow(aSpec As ParameterPPSGFullDTO, aLayoutFields As List(Of PPSGLayoutColumnDTO), aInfoField As SpecificationInfoItemRecord, aParamSequence As Integer) As RndvSpIiPpsgRow
            Dim rowStub As SpPpsgRowStub = ParameterSpecSetAssembler.Map(aInfoField, aSpec, aParamSequence)
            Dim lPr = Session.Context.RndvPr.FindFast(Session.Context, rowStub.PR, rowStub.PR_VERSION)
            ' Both descriptions come from private properties of the PR record found by the stub's
            ' PR and PR_VERSION.
            rowStub.SHORT_DESC = lPr.GetValueOfPrivateProperty("SHORT_DESC_MAIN")
            rowStub.DESCRIPTION = lPr.GetValueOfPrivateProperty("DESCRIPTION_MAIN")
            Dim lAttributes = ParameterAttributeAssembler.Map(aSpec.Attributes.ToList)
            Dim lRes = CreateOrUpdatePpsgRow(rowStub, lAttributes, aLayoutFields, NewRowHistorySetter)
            Return lRes.Row
        End Function

        Protected Overrides Sub VerifyAndUpdateSequences(aParent As InfoFieldDTO, aItems As List(Of ParameterPPSGFullDTO))
            For Each lItem In aItems
                ' Sequences below 1 are clamped in place and nothing is renumbered, so -3 and 0
                ' both become 0 while 2 stays 2.
                If lItem.Sequence < 1 Then
                    lItem.Sequence = 0
                End If
            Next
        End Sub

        Protected Overrides Function AddPpsgLayout(aInfoField As SpecificationInfoItemRecord) As SpecificationInfoItemLayoutRecord
            ' The layout source is the first IePp record whose IE matches the info field's II and
            ' whose IE_VERSION matches too.
            Dim lPpsgInfoField = Session.Context.RndvIePp.Where(Function(x) x.IE = aInfoField.II AndAlso x.IE_VERSION = aInfoField.IE_VERSION.Value).FirstOrDefault()
            If lPpsgInfoField Is Nothing Then
                Throw New BusinessException(GetTranslatedException("LayoutNotFound"))
            End If
            ' The record's own LY_VERSION is replaced by whatever version GetActiveLayoutVersion
            ' resolves.
            Dim lVersion = GetActiveLayoutVersion(lPpsgInfoField.LY.Value, lPpsgInfoField.LY_VERSION.Value)
            Dim lRes = New SpecificationInfoItemLayoutRecord() With {
                .SP = aInfoField.SP,
                .SP_VERSION = aInfoField.SP_VERSION,
                .ICNODE = aInfoField.ICNODE,
                .IINODE = aInfoField.IINODE,
                .SEQ = 1,
                .LY = lPpsgInfoField.LY.Value,
                .LY_VERSION = lVersion
            }
            ' The new record is only added to the context and is not saved here.
            Session.Context.RndvSpIiLy.Add(lRes)
            Return lRes
        End Function

        Friend Overrides Function GetAttributesFromLayoutFields(aInfoField As SpecificationInfoItemRecord, aLayoutFields As List(Of PPSGLayoutColumnDTO)) As List(Of RndvSpIiPpsgAu)
            Dim lRes As New List(Of RndvSpIiPpsgAu)
            For Each lField In aLayoutFields
                If Not lField.IsAttributeField() Then
                    Continue For
                End If

                ' The field name must be numeric, or Integer.Parse throws a FormatException.
                Dim lAuId = Integer.Parse(lField.GetFieldNameFromLayout)
                Dim lAuVersion = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvAu)(lAuId, -1, True).Version

                ' When several layout fields point to the same attribute, only the first one is
                ' kept.
                If lRes.Any(Function(x) x.AU = lAuId) Then
                    Continue For
                End If
                lRes.Add(New RndvSpIiPpsgAu() With {
                    .SP = aInfoField.SP,
                    .SP_VERSION = aInfoField.SP_VERSION,
                    .ICNODE = aInfoField.ICNODE,
                    .IINODE = aInfoField.IINODE,
                    .AU = lAuId,
                    .AU_VERSION = lAuVersion
                })
            Next
            Return lRes
        End Function

    End Class
End Namespace
