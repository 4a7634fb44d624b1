''' <summary>
''' Implementers compute hashes in one call, given an RnDConnection as their context.
''' </summary>
Public Interface IHasher
  Sub ComputeHashes(ByVal aContext As RnDConnection)
End Interface
