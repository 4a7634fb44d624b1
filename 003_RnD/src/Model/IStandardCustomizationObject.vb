Namespace Model
    ''' <summary>
    ''' A customization object that wraps one business object (request, sample, parameter, ...);
    ''' parents of attributes, info cards and documents are typed so.
    ''' </summary>
    Public Interface IStandardCustomizationObject
        Inherits ICustomizationObject
    End Interface
End Namespace
