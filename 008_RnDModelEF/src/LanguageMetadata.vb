Friend Class LanguageMetadata


#Region "Data"

    ''' <summary>
    ''' Shared, so every instance locks on the same object.
    ''' </summary>
    Private Shared Property mSyncLock As Object = New Object


#End Region

End Class
