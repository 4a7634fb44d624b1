Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  ''' <summary>
  ''' Declares attribute operations for a parameter node within a sample, addressed either by five
  ''' Decimal keys or by a ParameterFullDTO.
  ''' </summary>
  Public Interface ISampleParameterAttributes

    Function GetAll(ByVal aSampleId As Decimal, ByVal aParameterGroup As Decimal, ByVal aParameterGroupNode As Decimal, ByVal aParameter As Decimal, ByVal aParameterNode As Decimal) As List(Of AttributeDTO)

    ''' <summary>
    ''' Takes the same five keys as GetAll in the same order, though the first is named aSample here
    ''' rather than aSampleId.
    ''' </summary>
    Function GetLayoutBasedAttributes(ByVal aSample As Decimal, ByVal aParameterGroup As Decimal, ByVal aParameterGroupNode As Decimal, ByVal aParameter As Decimal, ByVal aParameterNode As Decimal) As List(Of AttributeDTO)

    ''' <summary>
    ''' aPreference defaults to Preferences.All.
    ''' </summary>
    Function HasLayoutBasedAttributes(ByVal aDto As ParameterFullDTO, Optional ByVal aPreference As Global.RnD.Common.Enums.Preferences = Global.RnD.Common.Enums.Preferences.All) As Boolean

    ''' <summary>
    ''' SC, PG, PGNODE, PA and PANODE are the same five keys GetAll takes, in the same order.
    ''' </summary>
    Function AssignAttribute(ByVal aAttributeDTO As AttributeDTO, ByVal SC As Decimal, ByVal PG As Decimal, ByVal PGNODE As Decimal, ByVal PA As Decimal, ByVal PANODE As Decimal) As AttributeDTO

    ''' <summary>
    ''' Uses the attribute plus the five keys in GetAll order but returns nothing, whereas
    ''' AssignAttribute hands back an AttributeDTO.
    ''' </summary>
    Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO, ByVal SC As Decimal, ByVal PG As Decimal, ByVal PGNODE As Decimal, ByVal PA As Decimal, ByVal PANODE As Decimal)

    ''' <summary>
    ''' Keyed exactly like DeleteAttribute, and likewise returns no result to the caller.
    ''' </summary>
    Sub UpdateAttribute(ByVal aAttributeDTO As AttributeDTO, ByVal SC As Decimal, ByVal PG As Decimal, ByVal PGNODE As Decimal, ByVal PA As Decimal, ByVal PANODE As Decimal)

  End Interface

End Namespace
