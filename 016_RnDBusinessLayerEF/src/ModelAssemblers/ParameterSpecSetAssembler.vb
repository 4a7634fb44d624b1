' Converts between the Rndv entity rows and the parameter spec-set DTOs and row stubs, through
' overloaded Map functions that each build and return a new object from their arguments alone. No
' state is kept between calls, so the overloads can be called in any order. Data moves along
' chains: entities to ParameterPPSGFullDTO, that DTO to RqPpsgRowStub, the stub to
' RndvRqIiPpsgRow, plus copies of existing rows, cells and cell-language records under another RQ.
' Where both a RndvPpPr and a RndvPr are given, the RndvPpPr format or unit wins when it is
' present and non-empty.
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace ModelAssemblers

Public Class ParameterSpecSetAssembler

    ''' <summary>
    ''' Builds a full parameter DTO from a spec-set row, taking the limits, specs, deviations,
    ''' target and VALUE_S from aRndvIpIePs and the version and descriptions from aRndvPr. Sequence
    ''' comes from the spec-set PR_SEQ, not from a separate argument.
    ''' </summary>
    Friend Function Map(
        aRndvIpIePs As RndvIpIePs,
        aRndvPr As RndvPr,
        aRndvPpPr As RndvPpPr) As ParameterPPSGFullDTO

        ' aRndvPpPr may be Nothing. Format then falls back to aRndvPr.FORMAT, which also happens
        ' when aRndvPpPr.FORMAT is empty.
        Return New ParameterPPSGFullDTO() With {
            .ParameterDefinition = aRndvIpIePs.PR,
            .ParameterDefinitionVersion = aRndvPr.VERSION,
            .Sequence = aRndvIpIePs.PR_SEQ,
            .LowLimit = aRndvIpIePs.LOW_LIMIT,
            .HighLimit = aRndvIpIePs.HIGH_LIMIT,
            .LowSpec = aRndvIpIePs.LOW_SPEC,
            .HighSpec = aRndvIpIePs.HIGH_SPEC,
            .LowDeviation = aRndvIpIePs.LOW_DEV,
            .HighDeviation = aRndvIpIePs.HIGH_DEV,
            .RelativeLowDeviation = aRndvIpIePs.REL_LOW_DEV,
            .RelativeHighDeviation = aRndvIpIePs.REL_HIGH_DEV,
            .Target = aRndvIpIePs.TARGET,
            .ValueS = aRndvIpIePs.VALUE_S,
            .Format = If(aRndvPpPr IsNot Nothing AndAlso Not String.IsNullOrEmpty(aRndvPpPr.FORMAT), aRndvPpPr.FORMAT, aRndvPr.FORMAT),
            .FrequencyType = aRndvIpIePs.FREQ_TP,
            .Unit = aRndvIpIePs.UNIT,
            .OrderNumber = aRndvIpIePs.ORDER_NUMBER,
            .Description = If(aRndvPr IsNot Nothing, aRndvPr.DESCRIPTION, ""),
            .ShortDescription = If(aRndvPr IsNot Nothing, aRndvPr.SHORT_DESC, "")
        }
    End Function

    ''' <summary>
    ''' Every limit, spec, deviation, target and warning value is read from the first entry of
    ''' Specs, so Specs must hold at least one element or First throws InvalidOperationException.
    ''' Any later entries are ignored. This is the only overload that fills the Warning fields.
    ''' Description and ValueS are left unset.
    ''' </summary>
    Friend Function Map(aParameterDefinition As ParameterProfileParameterDefinitionFullDTO) As ParameterPPSGFullDTO
        Return New ParameterPPSGFullDTO() With {
            .ParameterDefinition = aParameterDefinition.PR,
            .ParameterDefinitionVersion = aParameterDefinition.PR_Version,
            .Sequence = aParameterDefinition.Sequence,
            .LowLimit = aParameterDefinition.Specs.First().LowLimit,
            .HighLimit = aParameterDefinition.Specs.First().HighLimit,
            .LowSpec = aParameterDefinition.Specs.First().LowSpec,
            .HighSpec = aParameterDefinition.Specs.First().HighSpec,
            .LowDeviation = aParameterDefinition.Specs.First().LowDeviation,
            .HighDeviation = aParameterDefinition.Specs.First().HighDeviation,
            .RelativeLowDeviation = aParameterDefinition.Specs.First().RelativeLowDeviation,
            .RelativeHighDeviation = aParameterDefinition.Specs.First().RelativeHighDeviation,
            .Target = aParameterDefinition.Specs.First().Target,
            .WarningLimit = aParameterDefinition.Specs.First().WarningLimit,
            .WarningSpec = aParameterDefinition.Specs.First().WarningSpec,
            .WarningTarget = aParameterDefinition.Specs.First().WarningTarget,
            .ShortDescription = aParameterDefinition.ShortDescription,
            .FrequencyType = aParameterDefinition.FrequencyType,
            .Format = aParameterDefinition.Format,
            .Unit = aParameterDefinition.Unit,
            .OrderNumber = aParameterDefinition.Position
        }
    End Function

    ''' <summary>
    ''' Produces the grid header for an info field, reading the layout through the RndvIe.RndvIePp
    ''' navigation chain, so both must be loaded and non-null. ParentType is always
    ''' MATERIAL_REQUIREMENT here.
    ''' </summary>
    Friend Function Map(aSource As RndvRqIi) As PPSGGridFullDTO
        Return New PPSGGridFullDTO() With {
            .InfoCard = aSource.IC,
            .InfoCardNodeNumber = aSource.ICNODE,
            .InfoField = aSource.II,
            .InfoFieldNodeNumber = aSource.IINODE,
            .Layout = aSource.RndvIe.RndvIePp.LY,
            .LayoutVersion = aSource.RndvIe.RndvIePp.LY_VERSION,
            .ParentType = ObjectType.MATERIAL_REQUIREMENT
        }
    End Function

    ''' <summary>
    ''' aPpPr is dereferenced directly and must not be Nothing, while aPpSpa is optional. Format and
    ''' Unit each prefer the aPpPr value unless it is null or empty. Attributes are projected from
    ''' aPr.RndvPrAu, and ToList materializes them so the DTO holds a fixed list rather than a
    ''' deferred query.
    ''' </summary>
    Friend Function Map(aPr As RndvPr, aPpPr As RndvPpPr, aPpSpa As RndvPpSpa) As ParameterPPSGFullDTO
        Dim lParameter As New ParameterPPSGFullDTO() With {
            .ParameterDefinition = aPr.PR,
            .ParameterDefinitionVersion = aPr.VERSION,
            .ShortDescription = aPr.SHORT_DESC,
            .Description = aPr.DESCRIPTION,
            .Format = If([String].IsNullOrEmpty(aPpPr.FORMAT), aPr.FORMAT, aPpPr.FORMAT),
            .Unit = If([String].IsNullOrEmpty(aPpPr.UNIT), aPr.UNIT, aPpPr.UNIT),
            .Attributes = aPr.RndvPrAu.Select(Function(y) New AttributeDTO() With {
                                        .ID = y.AU,
                                        .Sequence = y.AUSEQ,
                                        .Value = y.VALUE}).ToList
        }
        ' When aPpSpa is Nothing, the limit, spec, deviation and target fields keep their DTO
        ' defaults. Sequence, FrequencyType and OrderNumber are never set by this overload.
        If aPpSpa IsNot Nothing Then
            lParameter.LowDeviation = aPpSpa.LOW_DEV
            lParameter.LowLimit = aPpSpa.LOW_LIMIT
            lParameter.LowSpec = aPpSpa.LOW_SPEC
            lParameter.HighDeviation = aPpSpa.HIGH_DEV
            lParameter.HighLimit = aPpSpa.HIGH_LIMIT
            lParameter.HighSpec = aPpSpa.HIGH_SPEC
            lParameter.RelativeLowDeviation = aPpSpa.REL_LOW_DEV
            lParameter.RelativeHighDeviation = aPpSpa.REL_HIGH_DEV
            lParameter.Target = aPpSpa.TARGET
        End If

        Return lParameter
    End Function

    ''' <summary>
    ''' Builds a row stub whose key fields come from the info field and whose spec values come from
    ''' aSpecSet. PR_SEQ is taken from aSequence instead of aSpecSet.PR_SEQ, so the caller decides
    ''' the row position. For example, passing 3 gives PR_SEQ 3 whatever the spec set held. The
    ''' descriptions are read by property name through the GetValueByPropertyName extension. Format
    ''' uses the same RndvPpPr-then-RndvPr fallback as the first overload.
    ''' </summary>
    Friend Function Map(
        aInfoField As RndvRqIi,
        aSpecSet As RndvIpIePs,
        aParameter As RndvPr,
        aSequence As Decimal,
        aRndvPpPr As RndvPpPr
    ) As RqPpsgRowStub

        Return New RqPpsgRowStub() With {
            .RQ = aInfoField.RQ,
            .IC = aInfoField.IC,
            .ICNODE = aInfoField.ICNODE,
            .IINODE = aInfoField.IINODE,
            .FREQ_TP = aSpecSet.FREQ_TP,
            .ORDER_NUMBER = aSpecSet.ORDER_NUMBER,
            .PR = aSpecSet.PR,
            .PR_VERSION = aParameter.VERSION,
            .UNIT = aSpecSet.UNIT,
            .PR_SEQ = aSequence,
            .SHORT_DESC = aParameter.GetValueByPropertyName("SHORT_DESC_MAIN", False),
            .DESCRIPTION = aParameter.GetValueByPropertyName("DESCRIPTION_MAIN", False),
            .HIGH_DEV = aSpecSet.HIGH_DEV,
            .HIGH_LIMIT = aSpecSet.HIGH_LIMIT,
            .HIGH_SPEC = aSpecSet.HIGH_SPEC,
            .LOW_DEV = aSpecSet.LOW_DEV,
            .LOW_LIMIT = aSpecSet.LOW_LIMIT,
            .LOW_SPEC = aSpecSet.LOW_SPEC,
            .REL_HIGH_DEV = aSpecSet.REL_HIGH_DEV,
            .REL_LOW_DEV = aSpecSet.REL_LOW_DEV,
            .TARGET = aSpecSet.TARGET,
            .VALUE_S = aSpecSet.VALUE_S,
            .FORMAT = If(aRndvPpPr IsNot Nothing AndAlso Not String.IsNullOrEmpty(aRndvPpPr.FORMAT), aRndvPpPr.FORMAT, aParameter.FORMAT)
        }
    End Function

    ''' <summary>
    ''' Same stub shape as the entity-based overload, but built from a DTO. PR_SEQ again comes from
    ''' aSequence, overriding the DTO Sequence. SHORT_DESC and DESCRIPTION are not copied and stay
    ''' unset.
    ''' </summary>
    Friend Function Map(
        aInfoField As RndvRqIi,
        aSpecSet As ParameterPPSGFullDTO,
        aSequence As Decimal
    ) As RqPpsgRowStub

        Return New RqPpsgRowStub() With {
            .RQ = aInfoField.RQ,
            .IC = aInfoField.IC,
            .ICNODE = aInfoField.ICNODE,
            .IINODE = aInfoField.IINODE,
            .FORMAT = aSpecSet.Format,
            .FREQ_TP = aSpecSet.FrequencyType,
            .ORDER_NUMBER = aSpecSet.OrderNumber,
            .PR = aSpecSet.ParameterDefinition,
            .PR_VERSION = aSpecSet.ParameterDefinitionVersion,
            .UNIT = aSpecSet.Unit,
            .PR_SEQ = aSequence,
            .HIGH_DEV = aSpecSet.HighDeviation,
            .HIGH_LIMIT = aSpecSet.HighLimit,
            .HIGH_SPEC = aSpecSet.HighSpec,
            .LOW_DEV = aSpecSet.LowDeviation,
            .LOW_LIMIT = aSpecSet.LowLimit,
            .LOW_SPEC = aSpecSet.LowSpec,
            .REL_HIGH_DEV = aSpecSet.RelativeHighDeviation,
            .REL_LOW_DEV = aSpecSet.RelativeLowDeviation,
            .TARGET = aSpecSet.Target,
            .VALUE_S = aSpecSet.ValueS
        }
    End Function

    ''' <summary>
    ''' Reverses a stored grid row into a DTO carrying only the row-level fields. Limits, specs,
    ''' deviations, target and attributes remain at their defaults, since none are assigned.
    ''' </summary>
    Friend Function Map(
        lRow As RndvRqIiPpsgRow) As ParameterPPSGFullDTO
        Return New ParameterPPSGFullDTO() With {
            .InfoCardNode = lRow.ICNODE,
            .ParameterDefinition = lRow.PR,
            .ParameterDefinitionVersion = lRow.PR_VERSION,
            .Sequence = lRow.PR_SEQ,
            .ShortDescription = lRow.SHORT_DESC,
            .Description = lRow.DESCRIPTION,
            .Unit = lRow.UNIT,
            .Format = lRow.FORMAT,
            .OrderNumber = lRow.ORDER_NUMBER,
            .FrequencyType = lRow.FREQ_TP
        }
    End Function

    ''' <summary>
    ''' Takes the RQ, IC and node keys from aParent, with ParentId becoming RQ. Unlike the overload
    ''' with aSequence, PR_SEQ comes from the DTO's own Sequence and the descriptions are copied.
    ''' </summary>
    Friend Function Map(
        aSpecSet As ParameterPPSGFullDTO,
        aParent As InfoFieldDTO
    ) As RqPpsgRowStub

        Return New RqPpsgRowStub() With {
            .RQ = aParent.ParentId,
            .IC = aParent.InfoCard,
            .ICNODE = aParent.InfoCardNodeNumber,
            .IINODE = aParent.InfoFieldNodeNumber,
            .FORMAT = aSpecSet.Format,
            .FREQ_TP = aSpecSet.FrequencyType,
            .ORDER_NUMBER = aSpecSet.OrderNumber,
            .PR = aSpecSet.ParameterDefinition,
            .PR_VERSION = aSpecSet.ParameterDefinitionVersion,
            .UNIT = aSpecSet.Unit,
            .PR_SEQ = aSpecSet.Sequence,
            .SHORT_DESC = aSpecSet.ShortDescription,
            .DESCRIPTION = aSpecSet.Description,
            .HIGH_DEV = aSpecSet.HighDeviation,
            .HIGH_LIMIT = aSpecSet.HighLimit,
            .HIGH_SPEC = aSpecSet.HighSpec,
            .LOW_DEV = aSpecSet.LowDeviation,
            .LOW_LIMIT = aSpecSet.LowLimit,
            .LOW_SPEC = aSpecSet.LowSpec,
            .REL_HIGH_DEV = aSpecSet.RelativeHighDeviation,
            .REL_LOW_DEV = aSpecSet.RelativeLowDeviation,
            .TARGET = aSpecSet.Target,
            .VALUE_S = aSpecSet.ValueS
        }
    End Function

    ''' <summary>
    ''' Creates a new row that copies every shown field except RQ, which is replaced by aRq. For
    ''' example, a row with RQ 5 mapped with aRq 9 yields an RQ 9 row with the same IC, ICNODE,
    ''' IINODE and PR_SEQ. The source entity is not modified.
    ''' </summary>
    Friend Function Map(
        aPpsgRow As RndvRqIiPpsgRow, aRq As Decimal) As RndvRqIiPpsgRow
        Return New RndvRqIiPpsgRow() With {
            .RQ = aRq,
            .IC = aPpsgRow.IC,
            .ICNODE = aPpsgRow.ICNODE,
            .IINODE = aPpsgRow.IINODE,
            .FORMAT = aPpsgRow.FORMAT,
            .FREQ_TP = aPpsgRow.FREQ_TP,
            .ORDER_NUMBER = aPpsgRow.ORDER_NUMBER,
            .PR = aPpsgRow.PR,
            .PR_VERSION = aPpsgRow.PR_VERSION,
            .UNIT = aPpsgRow.UNIT,
            .PR_SEQ = aPpsgRow.PR_SEQ,
            .SHORT_DESC = aPpsgRow.SHORT_DESC,
            .DESCRIPTION = aPpsgRow.DESCRIPTION
        }
    End Function

    ''' <summary>
    ''' Copies a grid cell to another RQ in the same way as the row copy. It keeps IC, ICNODE,
    ''' IINODE and PR_SEQ unchanged, so a cell copied with the same aRq still lines up with its
    ''' copied row.
    ''' </summary>
    Friend Function Map(
        aPpsgCell As RndvRqIiPpsgCell, aRq As Decimal) As RndvRqIiPpsgCell
        Return New RndvRqIiPpsgCell() With {
            .RQ = aRq,
            .IC = aPpsgCell.IC,
            .ICNODE = aPpsgCell.ICNODE,
            .IINODE = aPpsgCell.IINODE,
            .COL_TP = aPpsgCell.COL_TP,
            .VALUE = aPpsgCell.VALUE,
            .VALUE_S = aPpsgCell.VALUE_S,
            .PR_SEQ = aPpsgCell.PR_SEQ,
            .LY_DSP_TITLE = aPpsgCell.LY_DSP_TITLE,
            .LY_SEQ = aPpsgCell.LY_SEQ,
            .LY = aPpsgCell.LY,
            .LY_VERSION = aPpsgCell.LY_VERSION
        }
    End Function

    ''' <summary>
    ''' Copies a per-language cell value to another RQ. It keeps PR_SEQ, LY_SEQ and LANG_ID, so it
    ''' still matches the cell copied by the previous overload.
    ''' </summary>
    Friend Function Map(
        aPpsgCellLang As RndvRqIiPpsgCellLang, aRq As Decimal) As RndvRqIiPpsgCellLang
        Return New RndvRqIiPpsgCellLang() With {
            .RQ = aRq,
            .IC = aPpsgCellLang.IC,
            .ICNODE = aPpsgCellLang.ICNODE,
            .IINODE = aPpsgCellLang.IINODE,
            .PR_SEQ = aPpsgCellLang.PR_SEQ,
            .LY_SEQ = aPpsgCellLang.LY_SEQ,
            .LANG_ID = aPpsgCellLang.LANG_ID,
            .VALUE_S = aPpsgCellLang.VALUE_S
        }
    End Function

    ''' <summary>
    ''' Turns a stub into a new grid row entity with only row-level fields. The stub's limit, spec,
    ''' deviation, target and VALUE_S values are not carried over.
    ''' </summary>
    Friend Function Map(
        lPpsgRowStub As RqPpsgRowStub) As RndvRqIiPpsgRow

        Return New RndvRqIiPpsgRow() With {
            .RQ = lPpsgRowStub.RQ,
            .IC = lPpsgRowStub.IC,
            .ICNODE = lPpsgRowStub.ICNODE,
            .IINODE = lPpsgRowStub.IINODE,
            .FORMAT = lPpsgRowStub.FORMAT,
            .FREQ_TP = lPpsgRowStub.FREQ_TP,
            .ORDER_NUMBER = lPpsgRowStub.ORDER_NUMBER,
            .PR = lPpsgRowStub.PR,
            .PR_VERSION = lPpsgRowStub.PR_VERSION,
            .UNIT = lPpsgRowStub.UNIT,
            .PR_SEQ = lPpsgRowStub.PR_SEQ,
            .SHORT_DESC = lPpsgRowStub.SHORT_DESC,
            .DESCRIPTION = lPpsgRowStub.DESCRIPTION
        }
    End Function

End Class

End Namespace
