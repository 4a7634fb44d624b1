Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  Public Interface ISampleParameterGroupAccessRights

    ''' <summary>
    ''' Group rights use three keys: sample, group and group node.
    ''' </summary>
    Function GetHeaders(ByVal aSampleId As Decimal, ByVal aParameterGroup As Decimal, ByVal aParameterGroupNode As Decimal) As IEnumerable(Of AccessRightDTO)

      ''' <summary>Saves the access rights: the new list against the old one.</summary>
      Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As Global.RnD.Model.EF.RndvScPg)

      ''' <summary>Copies the access rights of one sample's parameter groups to another sample.</summary>
      Function CopyAccessRights(aSourceSampleId As String, aDestinationSampleId As String) As List(Of AccessRightDTO)

  End Interface

End Namespace
