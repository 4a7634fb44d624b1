Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  Public Interface ISampleInfoCardAccessRights

    ''' <summary>
    ''' All three keys, aRequestId, aInfoCardId and aInfoCardNode, are nullable.
    ''' </summary>
    Function GetHeaders(ByVal aRequestId As Decimal?, ByVal aInfoCardId As Decimal?, ByVal aInfoCardNode As Decimal?) As IEnumerable(Of AccessRightDTO)

  End Interface

End Namespace
