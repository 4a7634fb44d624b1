' Handles parameter spec-set grids on info fields. It reads a grid definition per info field, or
' in full through an info profile, and lists the parameters and units for the grid. It saves the
' definition or the grid contents as new-versus-old pairs and builds spec sets from a parameter
' profile or a single parameter.
Imports System.ServiceModel
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports System.ServiceModel.Web
Public Interface ISpecificationInfoFieldParameterSpecSet

    Function GetHeader(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As PPSGGridSpecificationDTO
    Function GetFull(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal, aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, aInfoFieldSequence As Decimal) As PPSGGridSpecificationDTO

    Function GetParametersForSpecsGrid(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As IQueryable(Of ParameterDefinitionFullDTO)


    ''' <summary>
    ''' This variant addresses the field through info card and node ids plus an entity;
    ''' aEntityVersion defaults to Nothing when omitted.
    ''' </summary>
    Function GetParametersForSpecsGridOpSide(aInfoCardId As Decimal, aIcNode As Decimal, aInfoFieldId As Decimal, aIiNode As Decimal, aEntityId As Decimal, Optional aEntityVersion As Decimal? = Nothing) As IQueryable(Of ParameterPPSGFullDTO)

    Function GetSpecificationParameterUnits(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, aParameter As Decimal) As IQueryable(Of String)

    ''' <summary>
    ''' UpdateDefinition changes the grid definition of an info field, while Update saves grid
    ''' contents under an RndvIpIe parent together with layout details.
    ''' </summary>
    Sub UpdateDefinition(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, aNewParameterSpecSetGridInfo As ParameterSpecSetGridDTO, aOldParameterSpecSetGridInfo As ParameterSpecSetGridDTO)

    Sub Update(aNewParameterSpecSetGrid As PPSGGridFullDTO, aOldParameterSpecSetGrid As PPSGGridFullDTO, aParent As RndvIpIe, aLayoutDetails As List(Of LayoutDetailDTO))
    Function GetSpecSetCopyOfParameterProfile(aParameterProfile As Decimal, aParameterProfileVersion As Decimal) As IQueryable(Of ParameterPPSGSpecificationDTO)
    Function GetSpecSetFromParameter(aSp As Decimal, aSpVersion As Decimal, aIcNode As Decimal, aIiNode As Decimal, aParamId As Decimal, aParamVersion As Decimal) As ParameterPPSGFullDTO
    Function GetEmptySpecSetFromPpPr(id As Decimal, paramId As Decimal) As ParameterPPSGFullDTO
    ''' <summary>
    ''' Returns a Boolean for the field position given by the six keys.
    ''' </summary>
    Function IsPPSGInfoField(aSp As Decimal, aVersion As Decimal, aInfoCard As Decimal, aInfoCardNode As Decimal, aInfoField As Decimal, aInfoFieldNode As Decimal) As Boolean

End Interface
