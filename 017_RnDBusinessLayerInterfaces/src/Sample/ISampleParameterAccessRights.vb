Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  Public Interface ISampleParameterAccessRights

    ''' <summary>
    ''' A parameter is keyed by sample, group and group node, and parameter and parameter node.
    ''' </summary>
    Function GetHeaders(ByVal aSampleId As Decimal, ByVal aParameterGroup As Decimal, ByVal aParameterGroupNode As Decimal, ByVal aParameter As Decimal, ByVal aParameterNode As Decimal) As List(Of AccessRightDTO)

      ''' <summary>Saves the access rights: the new list against the old one.</summary>
      Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As Global.RnD.Model.EF.RndvScPa)

  End Interface

End Namespace
