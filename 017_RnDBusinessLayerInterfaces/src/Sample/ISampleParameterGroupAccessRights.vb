Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  Public Interface ISampleParameterGroupAccessRights

    ''' <summary>
    ''' Group rights use three keys: sample, group and group node.
    ''' </summary>
    Function GetHeaders(ByVal aSampleId As Decimal, ByVal aParameterGroup As Decimal, ByVal aParameterGroupNode As Decimal) As IEnumerable(Of AccessRightDTO)

  End Interface

End Namespace
