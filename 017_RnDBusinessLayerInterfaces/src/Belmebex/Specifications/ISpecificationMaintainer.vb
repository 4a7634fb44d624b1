Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex.Specifications
''' <summary>
''' Defines the methods used for maintaining systemwide eh data.
''' </summary>
Public Interface ISpecificationMaintainer

    ''' <summary>
    ''' Changes PED on eligable specifications
    ''' </summary>
    ''' <remarks>This method is intended to be used from job</remarks>
    Sub MaintainSpecifications(ByVal aReferenceDate As DateTimeOffset)


    ''' <summary>
    ''' Used in background JOB , changes specification from inactive to active
    ''' </summary>
    ''' <remarks></remarks>
    Function PEDJobCheck() As Boolean


End Interface

End Namespace
