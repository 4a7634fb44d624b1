Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports System.ServiceModel
Imports System.ServiceModel.Web

''' <summary>
''' Declares two lookups that return ParameterPPSGFullDTO data: a queryable parameter set keyed by
''' info card, info field, their nodes and an entity, and a single DTO for one parameter and
''' version.
''' </summary>
Public Interface IRequestInfoFieldParameterSpecSet

    ''' <summary>
    ''' The result is an IQueryable, so callers can add further query operators to it;
    ''' aEntityVersion may be omitted and then defaults to Nothing.
    ''' </summary>
    Function GetParametersForSpecsGridOpSide(aInfoCardId As Decimal, aIcNode As Decimal, aInfoFieldId As Decimal, aIiNode As Decimal, aEntityId As Decimal, Optional aEntityVersion As Decimal? = Nothing) As IQueryable(Of ParameterPPSGFullDTO)
    ''' <summary>
    ''' Unlike the specification variant, this lookup takes aRq and no version.
    ''' </summary>
    Function GetSpecSetFromParameter(aRq As Decimal, aIcNode As Decimal, aIiNode As Decimal, aParamId As Decimal, aParamVersion As Decimal) As ParameterPPSGFullDTO
End Interface
