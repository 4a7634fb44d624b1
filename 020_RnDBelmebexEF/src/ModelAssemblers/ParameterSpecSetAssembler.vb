' Converts between EF entities (RndvIePp, RndvIpIePs, RndvEnIiPs, RndvSpIiPpsgRow and the records
' they hang off), business-layer DTOs and SpPpsgRowStub rows. The functions return a newly built
' object. The Sub overloads of Map instead overwrite fields on a target the caller passes in, and
' the caller keeps and saves that target. The class has no fields, so calls share no state and can
' run in any order. Several members come in pairs, a building function and a filling Sub, that
' write the same columns by the same rules, so a change to one belongs in its twin.
Imports RnD.Common
Imports RnD.BusinessLayer
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace ModelAssemblers
''' <summary>
''' Overloads of Map are told apart only by their parameter types, so adding an overload with a
''' matching signature would change which one a caller binds to. The Public members are reachable
''' from outside the assembly, while the Friend ones are not.
''' </summary>
Public Class ParameterSpecSetAssembler

#Region "Singe assembly"
    ''' <summary>
    ''' Maps RndvIePp to a ParameterSpecSetGridDTO
    ''' </summary>
    ''' <param name="aRndvIePp"> RndvIePp that should be mapped to ParameterSpecSetGridDTO</param>
    ''' <returns>Returns ParameterSpecSetGridDTO corresponding with provided RndvIePp</returns>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Function Map(ByVal aRndvIePp As RndvIePp) As Global.RnD.BusinessLayer.Interfaces.Model.PPSGGridSpecificationDTO
        ' LY and LY_VERSION are nullable on the entity, and .Value throws
        ' InvalidOperationException when either is empty, so only rows with a layout can be
        ' mapped. ParentType is fixed to InfoFieldDefinition whatever the row holds.
        Return New Global.RnD.BusinessLayer.Interfaces.Model.PPSGGridSpecificationDTO() With {
            .Parent = aRndvIePp.IE,
            .ParentVersion = aRndvIePp.IE_VERSION,
            .ParentType = Enums.ObjectType.InfoFieldDefinition,
            .ParameterProfile = aRndvIePp.PP,
            .ParameterProfileVersion = aRndvIePp.PP_VERSION,
            .Layout = aRndvIePp.LY.Value,
            .LayoutVersion = aRndvIePp.LY_VERSION.Value
        }
    End Function

    ''' <summary>
    ''' Mapping between SpecificationInfoItemRecord and PPSGGridFullDTO
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Function Map(ByVal aRndvSpIi As SpecificationInfoItemRecord) As Global.RnD.BusinessLayer.Interfaces.Model.PPSGGridFullDTO
        ' The layout is read through the RndvIe and RndvIePp navigation chain, so both must be
        ' loaded. CType on an empty nullable throws, just as .Value does. Parent, ParentVersion
        ' and ParameterProfile are left unset.
        Return New Global.RnD.BusinessLayer.Interfaces.Model.PPSGGridFullDTO() With {
            .InfoCard = aRndvSpIi.IC,
            .InfoCardNodeNumber = aRndvSpIi.ICNODE,
            .InfoField = aRndvSpIi.II,
            .InfoFieldNodeNumber = aRndvSpIi.IINODE,
            .Layout = CType(aRndvSpIi.RndvIe.RndvIePp.LY, Decimal),
            .LayoutVersion = CType(aRndvSpIi.RndvIe.RndvIePp.LY_VERSION, Decimal),
            .ParentType = Enums.ObjectType.InfoFieldDefinition
        }
    End Function


    ''' <summary>
    ''' Maps RndvEnIi to a PPSGGridSpecificationDTO
    ''' </summary>
    ''' <param name="aRndvEnIi"> RndvEnIi that should be mapped to PPSGGridSpecificationDTO</param>
    ''' <returns>Returns PPSGGridSpecificationDTO corresponding with provided RndvEnIi</returns>
    <Global.AspectOriented.BoundaryAspect()> _
    Public Function Map(ByVal aRndvEnIi As RndvEnIi) As Global.RnD.BusinessLayer.Interfaces.Model.PPSGGridSpecificationDTO
        ' Unlike the SpecificationInfoItemRecord overload, no ParentType or ParentVersion is set
        ' here. The layout again comes through RndvIe.RndvIePp and must be present.
        Return New Global.RnD.BusinessLayer.Interfaces.Model.PPSGGridSpecificationDTO() With {
            .Parent = aRndvEnIi.EN,
            .InfoCard = aRndvEnIi.IC,
            .InfoCardNodeNumber = aRndvEnIi.ICNODE,
            .InfoField = aRndvEnIi.II,
            .InfoFieldNodeNumber = aRndvEnIi.IINODE,
            .Layout = aRndvEnIi.RndvIe.RndvIePp.LY.Value,
            .LayoutVersion = aRndvEnIi.RndvIe.RndvIePp.LY_VERSION.Value
        }
    End Function

    ''' <summary>
    ''' Reverse of the RndvIePp-to-DTO mapping. It builds a new entity whose layout fields always
    ''' hold a value, taken from the DTO's non-nullable Layout and LayoutVersion.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Function Map(ByVal aParameterSpecSetGridInfo As Global.RnD.BusinessLayer.Interfaces.Model.ParameterSpecSetGridDTO) As RndvIePp
        Return New RndvIePp() With {
            .IE = aParameterSpecSetGridInfo.Parent,
            .IE_VERSION = aParameterSpecSetGridInfo.ParentVersion,
            .PP = aParameterSpecSetGridInfo.ParameterProfile,
            .PP_VERSION = aParameterSpecSetGridInfo.ParameterProfileVersion,
            .LY = New Nullable(Of Decimal)(aParameterSpecSetGridInfo.Layout),
            .LY_VERSION = New Nullable(Of Decimal)(aParameterSpecSetGridInfo.LayoutVersion)
        }
    End Function

    ''' <summary>
    ''' In-place twin of the function above, for updating an entity that is already tracked. It
    ''' overwrites all six columns, including the key-like IE and PP fields, so passing a DTO for a
    ''' different parent re-points the row.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Sub Map(ByVal aParameterSpecSetGridInfo As Global.RnD.BusinessLayer.Interfaces.Model.ParameterSpecSetGridDTO, ByVal aRndvIePp As RndvIePp)
        aRndvIePp.IE = aParameterSpecSetGridInfo.Parent
        aRndvIePp.IE_VERSION = aParameterSpecSetGridInfo.ParentVersion
        aRndvIePp.PP = aParameterSpecSetGridInfo.ParameterProfile
        aRndvIePp.PP_VERSION = aParameterSpecSetGridInfo.ParameterProfileVersion
        ' Wrapping in a new Nullable means LY is never left empty after this call. A Layout of 0
        ' is stored as 0, not as Nothing.
        aRndvIePp.LY = New Nullable(Of Decimal)(aParameterSpecSetGridInfo.Layout)
        aRndvIePp.LY_VERSION = New Nullable(Of Decimal)(aParameterSpecSetGridInfo.LayoutVersion)
    End Sub

    ''' <summary>
    ''' All limit, spec, deviation, target and warning values come from the first entry of Specs
    ''' only, and any later entries are ignored. Specs must therefore hold at least one entry.
    ''' Sequence.Value feeds both Sequence and OrderNumber, so Sequence must have a value. For
    ''' example, Sequence 3 gives OrderNumber 3.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Function Map(ByVal aParameterDefinition As Global.RnD.BusinessLayer.Interfaces.Model.ParameterProfileParameterDefinitionFullDTO) As Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGSpecificationDTO
        Return New Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGSpecificationDTO() With {
            .ParameterDefinition = aParameterDefinition.PR,
            .ParameterDefinitionVersion = aParameterDefinition.PR_Version,
            .Sequence = aParameterDefinition.Sequence.Value,
            .LowLimit = aParameterDefinition.Specs.First.LowLimit,
            .HighLimit = aParameterDefinition.Specs.First.HighLimit,
            .LowSpec = aParameterDefinition.Specs.First.LowSpec,
            .HighSpec = aParameterDefinition.Specs.First.HighSpec,
            .LowDeviation = aParameterDefinition.Specs.First.LowDeviation,
            .HighDeviation = aParameterDefinition.Specs.First.HighDeviation,
            .RelativeLowDeviation = aParameterDefinition.Specs.First.RelativeLowDeviation,
            .RelativeHighDeviation = aParameterDefinition.Specs.First.RelativeHighDeviation,
            .Target = aParameterDefinition.Specs.First.Target,
            .WarningLimit = aParameterDefinition.Specs.First.WarningLimit,
            .WarningSpec = aParameterDefinition.Specs.First.WarningSpec,
            .WarningTarget = aParameterDefinition.Specs.First.WarningTarget,
            .ShortDescription = aParameterDefinition.ShortDescription,
            .FrequencyType = aParameterDefinition.FrequencyType,
            .Format = aParameterDefinition.Format,
            .Unit = aParameterDefinition.Unit,
            .OrderNumber = aParameterDefinition.Sequence.Value
        }
    End Function

    ''' <summary>
    ''' Maps RndvEnIiPs to ParameterPPSGSpecificationDTO
    ''' </summary>
    ''' <param name="aSource">RndvEnIiPs to be used as a Source</param>
    <Global.AspectOriented.BoundaryAspect()> _
    Function Map(ByVal aSource As Global.RnD.Model.EF.RndvEnIiPs) As Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGSpecificationDTO
        ' SHORT_DESC fills both ShortDescription and Description. ParameterDefinitionVersion,
        ' FrequencyType and ValueS are not set. ORDER_NUMBER.Value throws if the column is empty.
        Return New Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGSpecificationDTO() With {
            .Sequence = aSource.PR_SEQ,
            .LowLimit = aSource.LOW_LIMIT,
            .HighLimit = aSource.HIGH_LIMIT,
            .LowSpec = aSource.LOW_SPEC,
            .HighSpec = aSource.HIGH_SPEC,
            .LowDeviation = aSource.LOW_DEV,
            .HighDeviation = aSource.HIGH_DEV,
            .RelativeLowDeviation = aSource.REL_LOW_DEV,
            .RelativeHighDeviation = aSource.REL_HIGH_DEV,
            .Target = aSource.TARGET,
            .ShortDescription = aSource.SHORT_DESC,
            .Format = aSource.FORMAT,
            .Unit = aSource.UNIT,
            .OrderNumber = aSource.ORDER_NUMBER.Value,
            .ParameterDefinition = aSource.PR,
            .Description = aSource.SHORT_DESC
        }
    End Function

    ''' <summary>
    ''' aRndvPr may be Nothing. In that case ParameterDefinitionVersion becomes Nothing and
    ''' Description becomes an empty string, while every other value still comes from aRndvIpIePs.
    ''' Format is not set, and ORDER_NUMBER must have a value.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Function Map(ByVal aRndvIpIePs As RndvIpIePs, ByVal aRndvPr As RndvPr) As Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGSpecificationDTO
        Return New Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGSpecificationDTO() With {
            .ParameterDefinition = aRndvIpIePs.PR,
            .ParameterDefinitionVersion = If(aRndvPr IsNot Nothing, New Nullable(Of Decimal)(aRndvPr.VERSION), Nothing),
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
            .ShortDescription = aRndvIpIePs.SHORT_DESC,
            .FrequencyType = aRndvIpIePs.FREQ_TP,
            .Unit = aRndvIpIePs.UNIT,
            .OrderNumber = aRndvIpIePs.ORDER_NUMBER.Value,
            .Description = If(aRndvPr IsNot Nothing, aRndvPr.DESCRIPTION, "")
        }
    End Function

    ''' <summary>
    ''' The key columns IP, VERSION, IE, IE_VERSION and IE_SEQ are copied from the parent row, so
    ''' the new spec row sits under that parent. IE_VERSION.Value, ParameterDefinition.Value and
    ''' ParameterDefinitionVersion.Value all throw when empty, rather than defaulting as MapEn does.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Function Map(ByVal aSpecSet As Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGFullDTO, ByVal aParent As RndvIpIe) As RndvIpIePs
        ' FREQ_TP keeps only Measurement or Custom; any other FrequencyType is stored as
        ' Undefined. Format is not written to this entity.
        Return New RndvIpIePs() With {
            .IP = aParent.IP,
            .VERSION = aParent.VERSION,
            .IE = aParent.IE,
            .IE_VERSION = aParent.IE_VERSION.Value,
            .IE_SEQ = aParent.SEQ,
            .PR = aSpecSet.ParameterDefinition.Value,
            .PR_VERSION = aSpecSet.ParameterDefinitionVersion.Value,
            .PR_SEQ = aSpecSet.Sequence,
            .SHORT_DESC = aSpecSet.ShortDescription,
            .FREQ_TP = If(aSpecSet.FrequencyType = Enums.FrequencyType.Measurement Or aSpecSet.FrequencyType = Enums.FrequencyType.Custom _
                , aSpecSet.FrequencyType _
                , Enums.FrequencyType.Undefined),
            .UNIT = aSpecSet.Unit,
            .LOW_LIMIT = aSpecSet.LowLimit,
            .HIGH_LIMIT = aSpecSet.HighLimit,
            .LOW_SPEC = aSpecSet.LowSpec,
            .HIGH_SPEC = aSpecSet.HighSpec,
            .LOW_DEV = aSpecSet.LowDeviation,
            .HIGH_DEV = aSpecSet.HighDeviation,
            .REL_LOW_DEV = aSpecSet.RelativeLowDeviation,
            .REL_HIGH_DEV = aSpecSet.RelativeHighDeviation,
            .TARGET = aSpecSet.Target,
            .ORDER_NUMBER = aSpecSet.OrderNumber,
            .VALUE_S = aSpecSet.ValueS
        }
    End Function

    ''' <summary>
    ''' Every missing id on the parent InfoFieldDTO, and a missing ParameterDefinition, becomes 0
    ''' instead of throwing. For example, InfoCard = Nothing gives IC = 0. No FREQ_TP, PR_VERSION or
    ''' VALUE_S is written, and FORMAT is carried over unlike the RndvIpIePs mappings.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Public Function MapEn(ByVal aSpecSet As Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGFullDTO, ByVal aParent As Global.RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO,
                               ByVal aCurrentPrVersion As Decimal) As RndvEnIiPs
        Return New RndvEnIiPs() With {
            .EN = If(aParent.ParentId Is Nothing, 0, aParent.ParentId.Value),
            .IC = If(aParent.InfoCard Is Nothing, 0, aParent.InfoCard.Value),
            .ICNODE = If(aParent.InfoCardNodeNumber Is Nothing, 0, aParent.InfoCardNodeNumber.Value),
            .IINODE = If(aParent.InfoFieldNodeNumber Is Nothing, 0, aParent.InfoFieldNodeNumber.Value),
            .PR = If(aSpecSet.ParameterDefinition Is Nothing, 0, aSpecSet.ParameterDefinition.Value),
            .PR_SEQ = aSpecSet.Sequence,
            .SHORT_DESC = aSpecSet.ShortDescription,
            .FORMAT = aSpecSet.Format,
            .UNIT = aSpecSet.Unit,
            .LOW_LIMIT = aSpecSet.LowLimit,
            .HIGH_LIMIT = aSpecSet.HighLimit,
            .LOW_SPEC = aSpecSet.LowSpec,
            .HIGH_SPEC = aSpecSet.HighSpec,
            .LOW_DEV = aSpecSet.LowDeviation,
            .HIGH_DEV = aSpecSet.HighDeviation,
            .REL_LOW_DEV = aSpecSet.RelativeLowDeviation,
            .REL_HIGH_DEV = aSpecSet.RelativeHighDeviation,
            .TARGET = aSpecSet.Target,
            .ORDER_NUMBER = aSpecSet.OrderNumber
        }
    End Function

    ''' <summary>
    ''' Fills an existing RndvIpIePs by the same rules as the function that builds one from
    ''' ParameterPPSGFullDTO, but the source here is ParameterPPSGSpecificationDTO. Keep the two in
    ''' step.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Sub Map(ByVal aSpecSet As Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGSpecificationDTO, ByVal aParent As RndvIpIe, ByVal aRndvIpIePs As RndvIpIePs)

        ' The parent's key overwrites whatever key the target already had, so the row becomes
        ' attached to aParent.
        aRndvIpIePs.IP = aParent.IP
        aRndvIpIePs.VERSION = aParent.VERSION
        aRndvIpIePs.IE = aParent.IE
        aRndvIpIePs.IE_VERSION = aParent.IE_VERSION.Value
        aRndvIpIePs.IE_SEQ = aParent.SEQ
        ' These .Value calls throw when the DTO has no parameter definition or version. The
        ' RndvEnIiPs Sub writes 0 instead.
        aRndvIpIePs.PR = aSpecSet.ParameterDefinition.Value
        aRndvIpIePs.PR_VERSION = aSpecSet.ParameterDefinitionVersion.Value
        aRndvIpIePs.PR_SEQ = aSpecSet.Sequence
        aRndvIpIePs.SHORT_DESC = aSpecSet.ShortDescription
        ' Example: a DTO with FrequencyType Custom keeps Custom, while any type other than
        ' Measurement or Custom is stored as Undefined.
        aRndvIpIePs.FREQ_TP = If(aSpecSet.FrequencyType = Enums.FrequencyType.Measurement Or aSpecSet.FrequencyType = Enums.FrequencyType.Custom _
            , aSpecSet.FrequencyType _
            , Enums.FrequencyType.Undefined)
        aRndvIpIePs.UNIT = aSpecSet.Unit
        aRndvIpIePs.LOW_LIMIT = aSpecSet.LowLimit
        aRndvIpIePs.HIGH_LIMIT = aSpecSet.HighLimit
        aRndvIpIePs.LOW_SPEC = aSpecSet.LowSpec
        aRndvIpIePs.HIGH_SPEC = aSpecSet.HighSpec
        aRndvIpIePs.LOW_DEV = aSpecSet.LowDeviation
        aRndvIpIePs.HIGH_DEV = aSpecSet.HighDeviation
        aRndvIpIePs.REL_LOW_DEV = aSpecSet.RelativeLowDeviation
        aRndvIpIePs.REL_HIGH_DEV = aSpecSet.RelativeHighDeviation
        aRndvIpIePs.TARGET = aSpecSet.Target
        aRndvIpIePs.ORDER_NUMBER = aSpecSet.OrderNumber
        ' VALUE_S is copied here, but the RndvEnIiPs overloads have no counterpart.
        aRndvIpIePs.VALUE_S = aSpecSet.ValueS
    End Sub

    ''' <summary>
    ''' In-place twin of MapEn. Missing parent ids and a missing ParameterDefinition are written as
    ''' 0, and FREQ_TP is never touched on the target.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Public Sub Map(ByVal aSpecSet As Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGSpecificationDTO, ByVal aParent As Global.RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO, ByVal aRndvEnIiPs As RndvEnIiPs)
        ' An empty ParentId gives EN = 0 rather than an exception; the next four columns follow
        ' the same rule.
        aRndvEnIiPs.EN = If(aParent.ParentId Is Nothing, 0, aParent.ParentId.Value)
        aRndvEnIiPs.IC = If(aParent.InfoCard Is Nothing, 0, aParent.InfoCard.Value)
        aRndvEnIiPs.ICNODE = If(aParent.InfoCardNodeNumber Is Nothing, 0, aParent.InfoCardNodeNumber.Value)
        aRndvEnIiPs.IINODE = If(aParent.InfoFieldNodeNumber Is Nothing, 0, aParent.InfoFieldNodeNumber.Value)
        aRndvEnIiPs.PR = If(aSpecSet.ParameterDefinition Is Nothing, 0, aSpecSet.ParameterDefinition.Value)
        aRndvEnIiPs.PR_SEQ = aSpecSet.Sequence
        aRndvEnIiPs.SHORT_DESC = aSpecSet.ShortDescription
        aRndvEnIiPs.FORMAT = aSpecSet.Format
        aRndvEnIiPs.UNIT = aSpecSet.Unit
        aRndvEnIiPs.LOW_LIMIT = aSpecSet.LowLimit
        aRndvEnIiPs.HIGH_LIMIT = aSpecSet.HighLimit
        aRndvEnIiPs.LOW_SPEC = aSpecSet.LowSpec
        aRndvEnIiPs.HIGH_SPEC = aSpecSet.HighSpec
        aRndvEnIiPs.LOW_DEV = aSpecSet.LowDeviation
        aRndvEnIiPs.HIGH_DEV = aSpecSet.HighDeviation
        aRndvEnIiPs.REL_LOW_DEV = aSpecSet.RelativeLowDeviation
        aRndvEnIiPs.REL_HIGH_DEV = aSpecSet.RelativeHighDeviation
        aRndvEnIiPs.TARGET = aSpecSet.Target
        aRndvEnIiPs.ORDER_NUMBER = aSpecSet.OrderNumber
    End Sub


    ''' <summary>
    ''' Field-by-field copy into a new RndvIpIePs. The RndvIpIePsDa collection is not carried over,
    ''' so dynamic attributes must be copied separately if they are needed.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Function Copy(ByVal aRndvIpIePs As Global.RnD.Model.EF.RndvIpIePs) As RndvIpIePs
        Return New RndvIpIePs() With {
                .IP = aRndvIpIePs.IP,
                .VERSION = aRndvIpIePs.VERSION,
                .IE = aRndvIpIePs.IE,
                .IE_VERSION = aRndvIpIePs.IE_VERSION,
                .IE_SEQ = aRndvIpIePs.IE_SEQ,
                .PR = aRndvIpIePs.PR,
                .PR_VERSION = aRndvIpIePs.PR_VERSION,
                .PR_SEQ = aRndvIpIePs.PR_SEQ,
                .SHORT_DESC = aRndvIpIePs.SHORT_DESC,
                .FREQ_TP = aRndvIpIePs.FREQ_TP,
                .UNIT = aRndvIpIePs.UNIT,
                .LOW_LIMIT = aRndvIpIePs.LOW_LIMIT,
                .HIGH_LIMIT = aRndvIpIePs.HIGH_LIMIT,
                .LOW_SPEC = aRndvIpIePs.LOW_SPEC,
                .HIGH_SPEC = aRndvIpIePs.HIGH_SPEC,
                .LOW_DEV = aRndvIpIePs.LOW_DEV,
                .HIGH_DEV = aRndvIpIePs.HIGH_DEV,
                .REL_LOW_DEV = aRndvIpIePs.REL_LOW_DEV,
                .REL_HIGH_DEV = aRndvIpIePs.REL_HIGH_DEV,
                .TARGET = aRndvIpIePs.TARGET,
                .VALUE_S = aRndvIpIePs.VALUE_S,
                .ORDER_NUMBER = aRndvIpIePs.ORDER_NUMBER
            }
    End Function

    ''' <summary>
    ''' Field-by-field copy into a new RndvEnIiPs, covering the same column set that MapEn writes.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Public Function Copy(ByVal aRndvEnIiPs As Global.RnD.Model.EF.RndvEnIiPs) As RndvEnIiPs
        Return New RndvEnIiPs() With {
                .EN = aRndvEnIiPs.EN,
                .IC = aRndvEnIiPs.IC,
                .ICNODE = aRndvEnIiPs.ICNODE,
                .IINODE = aRndvEnIiPs.IINODE,
                .PR = aRndvEnIiPs.PR,
                .PR_SEQ = aRndvEnIiPs.PR_SEQ,
                .SHORT_DESC = aRndvEnIiPs.SHORT_DESC,
                .FORMAT = aRndvEnIiPs.FORMAT,
                .UNIT = aRndvEnIiPs.UNIT,
                .LOW_LIMIT = aRndvEnIiPs.LOW_LIMIT,
                .HIGH_LIMIT = aRndvEnIiPs.HIGH_LIMIT,
                .LOW_SPEC = aRndvEnIiPs.LOW_SPEC,
                .HIGH_SPEC = aRndvEnIiPs.HIGH_SPEC,
                .LOW_DEV = aRndvEnIiPs.LOW_DEV,
                .HIGH_DEV = aRndvEnIiPs.HIGH_DEV,
                .REL_LOW_DEV = aRndvEnIiPs.REL_LOW_DEV,
                .REL_HIGH_DEV = aRndvEnIiPs.REL_HIGH_DEV,
                .TARGET = aRndvEnIiPs.TARGET,
                .ORDER_NUMBER = aRndvEnIiPs.ORDER_NUMBER
            }
    End Function

    ''' <summary>
    ''' Combines the key from aRndvEnIi (EN, IC, ICNODE, IINODE) with the parameter and limit values
    ''' of aRndvIpIePs. PR_SEQ, FORMAT and VALUE_S are not set on the result.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Public Function CreateOperationalSpec(ByVal aRndvIpIePs As RndvIpIePs,
                                          ByVal aRndvEnIi As RndvEnIi) As RndvEnIiPs
        Return New RndvEnIiPs() With {
            .EN = aRndvEnIi.EN,
            .IC = aRndvEnIi.IC,
            .ICNODE = aRndvEnIi.ICNODE,
            .IINODE = aRndvEnIi.IINODE,
            .PR = aRndvIpIePs.PR,
            .SHORT_DESC = aRndvIpIePs.SHORT_DESC,
            .UNIT = aRndvIpIePs.UNIT,
            .LOW_LIMIT = aRndvIpIePs.LOW_LIMIT,
            .HIGH_LIMIT = aRndvIpIePs.HIGH_LIMIT,
            .LOW_SPEC = aRndvIpIePs.LOW_SPEC,
            .HIGH_SPEC = aRndvIpIePs.HIGH_SPEC,
            .LOW_DEV = aRndvIpIePs.LOW_DEV,
            .HIGH_DEV = aRndvIpIePs.HIGH_DEV,
            .REL_LOW_DEV = aRndvIpIePs.REL_LOW_DEV,
            .REL_HIGH_DEV = aRndvIpIePs.REL_HIGH_DEV,
            .TARGET = aRndvIpIePs.TARGET,
            .ORDER_NUMBER = aRndvIpIePs.ORDER_NUMBER
        }

    End Function

    ''' <summary>
    ''' aParameter must not be Nothing, because it supplies PR_VERSION and both descriptions.
    ''' PR_VERSION comes from aParameter.VERSION rather than from aSpecSet.PR_VERSION, and PR_SEQ is
    ''' the aSequence argument rather than aSpecSet.PR_SEQ.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Function Map(ByVal aInfoField As SpecificationInfoItemRecord, ByVal aSpecSet As RndvIpIePs, ByVal aParameter As RndvPr, ByVal aSequence As Decimal, ByVal aRndvPpPr As RndvPpPr) As SpPpsgRowStub
        ' FORMAT prefers aRndvPpPr.FORMAT when aRndvPpPr exists and its FORMAT is non-empty. For
        ' example, aRndvPpPr = Nothing or FORMAT = "" falls back to aParameter.FORMAT.
        Return New SpPpsgRowStub() With {
            .SP = aInfoField.SP,
            .SP_VERSION = aInfoField.SP_VERSION,
            .IC = aInfoField.IC,
            .ICNODE = aInfoField.ICNODE,
            .IINODE = aInfoField.IINODE,
            .FORMAT = If(aRndvPpPr IsNot Nothing AndAlso Not String.IsNullOrEmpty(aRndvPpPr.FORMAT), aRndvPpPr.FORMAT, aParameter.FORMAT),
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
            .DYNAMIC_ATTRIBUTES = aSpecSet.RndvIpIePsDa.Select(Function(x) New PPSGDynamicAttributeStub() With {.AU_ID = x.AU, .SEQ = x.SEQ}).ToList()
        }
    End Function

    ''' <summary>
    ''' SHORT_DESC and DESCRIPTION are not set. FREQ_TP is copied unfiltered, unlike the
    ''' Measurement/Custom rule used for RndvIpIePs. ParameterDefinition and its version must both
    ''' have values.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Function Map(ByVal aInfoField As SpecificationInfoItemRecord, ByVal aSpecSet As Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGFullDTO, ByVal aSequence As Decimal) As SpPpsgRowStub
        Return New SpPpsgRowStub() With {
            .SP = aInfoField.SP,
            .SP_VERSION = aInfoField.SP_VERSION,
            .IC = aInfoField.IC,
            .ICNODE = aInfoField.ICNODE,
            .IINODE = aInfoField.IINODE,
            .FORMAT = aSpecSet.Format,
            .FREQ_TP = aSpecSet.FrequencyType,
            .ORDER_NUMBER = aSpecSet.OrderNumber,
            .PR = aSpecSet.ParameterDefinition.Value,
            .PR_VERSION = aSpecSet.ParameterDefinitionVersion.Value,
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
    ''' All five parent fields are read with .Value, so a missing ParentId, ParentVersion, InfoCard
    ''' or node number throws here, where MapEn would write 0. PR_SEQ comes from aSpecSet.Sequence.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Function Map(ByVal aSpecSet As Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGFullDTO, ByVal aParent As Global.RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO) As SpPpsgRowStub
        Return New SpPpsgRowStub() With {
            .SP = aParent.ParentId.Value,
            .SP_VERSION = aParent.ParentVersion.Value,
            .IC = aParent.InfoCard.Value,
            .ICNODE = aParent.InfoCardNodeNumber.Value,
            .IINODE = aParent.InfoFieldNodeNumber.Value,
            .FORMAT = aSpecSet.Format,
            .FREQ_TP = aSpecSet.FrequencyType,
            .ORDER_NUMBER = aSpecSet.OrderNumber,
            .PR = aSpecSet.ParameterDefinition.Value,
            .PR_VERSION = aSpecSet.ParameterDefinitionVersion.Value,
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
    ''' Copies only identity and descriptive columns. The limits, specs, deviations, target and
    ''' VALUE_S on aDestination are left as they were. ORDER_NUMBER.Value throws when the row has no
    ''' order number.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Sub Map(ByVal aSource As Global.RnD.Model.EF.RndvSpIiPpsgRow, ByVal aDestination As Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGSpecificationDTO)
        aDestination.SP = aSource.SP
        aDestination.SP_VERSION = aSource.SP_VERSION
        aDestination.InfoCardNode = aSource.ICNODE
        aDestination.ParameterDefinition = aSource.PR
        aDestination.ParameterDefinitionVersion = aSource.PR_VERSION
        aDestination.Sequence = aSource.PR_SEQ
        aDestination.ShortDescription = aSource.SHORT_DESC
        aDestination.Description = aSource.DESCRIPTION
        aDestination.Unit = aSource.UNIT
        aDestination.Format = aSource.FORMAT
        aDestination.OrderNumber = aSource.ORDER_NUMBER.Value
        aDestination.FrequencyType = aSource.FREQ_TP
    End Sub

    ''' <summary>
    ''' Same as the overload above, except that SP and SP_VERSION are not written to the full DTO.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Sub Map(ByVal aSource As RndvSpIiPpsgRow, ByVal aDestination As Global.RnD.BusinessLayer.Interfaces.Model.ParameterPPSGFullDTO)
        aDestination.InfoCardNode = aSource.ICNODE
        aDestination.ParameterDefinition = aSource.PR
        aDestination.ParameterDefinitionVersion = aSource.PR_VERSION
        aDestination.Sequence = aSource.PR_SEQ
        aDestination.ShortDescription = aSource.SHORT_DESC
        aDestination.Description = aSource.DESCRIPTION
        aDestination.Unit = aSource.UNIT
        aDestination.Format = aSource.FORMAT
        aDestination.OrderNumber = aSource.ORDER_NUMBER.Value
        aDestination.FrequencyType = aSource.FREQ_TP
    End Sub

    ''' <summary>
    ''' Copies the same column set as the two row-to-DTO Subs, plus IC and IINODE. Limits, VALUE_S
    ''' and DYNAMIC_ATTRIBUTES stay unset on the stub.
    ''' </summary>
    <Global.AspectOriented.BoundaryAspect()> _
    Friend Function MapToStub(ByVal aRow As Global.RnD.Model.EF.RndvSpIiPpsgRow) As SpPpsgRowStub
        Return New SpPpsgRowStub() With {
                .SP = aRow.SP,
                .SP_VERSION = aRow.SP_VERSION,
                .ICNODE = aRow.ICNODE,
                .PR = aRow.PR,
                .PR_VERSION = aRow.PR_VERSION,
                .PR_SEQ = aRow.PR_SEQ,
                .SHORT_DESC = aRow.SHORT_DESC,
                .DESCRIPTION = aRow.DESCRIPTION,
                .UNIT = aRow.UNIT,
                .FORMAT = aRow.FORMAT,
                .ORDER_NUMBER = aRow.ORDER_NUMBER.Value,
                .FREQ_TP = aRow.FREQ_TP,
                .IC = aRow.IC,
                .IINODE = aRow.IINODE
            }
    End Function
#End Region

End Class
End Namespace
