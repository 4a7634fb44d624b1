Namespace ExtensionMethods
Module InternalExtensionMethods

    ''' <summary>
    ''' GetApi method provides the capability of retrieving the customization API from any RnD model object.
    ''' </summary>
    ''' <param name="aCustomizationObject">The customization object from which to retrieve the configured API object.</param>
    ''' <returns name="api">An implementation of the IAPI interface.</returns>
    Friend Function GetApi(aCustomizationObject as Model.ICustomizationObject) As API.IAPI
        ' TryCast yields Nothing, rather than throwing, for a null argument or one that does not
        ' implement IHasAPI.
        Dim apiOwner As Model.BaseTypes.IHasAPI = TryCast(aCustomizationObject, Model.BaseTypes.IHasAPI)
        ' Both cases surface as ApplicationException here instead of a later
        ' NullReferenceException.
        If apiOwner Is Nothing Then Throw New ApplicationException("The instance specified as an argument does not have an internal API!")
        Return apiOwner.API
    End Function

End Module
End Namespace
