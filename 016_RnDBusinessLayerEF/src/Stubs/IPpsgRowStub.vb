Namespace Stubs

    ''' <summary>
    ''' A row stub of a PPSG info field (a parameter/parameter-group grid).
    ''' </summary>
    Public Interface IPpsgRowStub
    End Interface

End Namespace
