Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  Public Interface ISampleInfoCardAccessRights

    ''' <summary>
    ''' All three keys, aRequestId, aInfoCardId and aInfoCardNode, are nullable.
    ''' </summary>
    Function GetHeaders(ByVal aRequestId As Decimal?, ByVal aInfoCardId As Decimal?, ByVal aInfoCardNode As Decimal?) As IEnumerable(Of AccessRightDTO)

      ''' <summary>Saves the access rights: the new list against the old one.</summary>
      Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As Global.RnD.Model.EF.RndvScIc)

  End Interface

End Namespace
