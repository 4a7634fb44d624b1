''' <summary>
''' Hands a context that is about to save to the concurrency hasher the program registers
''' (RnD.Model.Concurrency's HashFactory, which implements IHasher). The model cannot reference
''' that assembly, so the hasher is set from outside; with none set, no hashes are computed.
''' </summary>
Public NotInheritable Class HashManager

    Private Sub New()
    End Sub

    Public Shared Property Hasher As IHasher

    Friend Shared Sub ComputeHashes(aContext As RnDConnection)
        If Hasher IsNot Nothing Then
            Hasher.ComputeHashes(aContext)
        End If
    End Sub

End Class
