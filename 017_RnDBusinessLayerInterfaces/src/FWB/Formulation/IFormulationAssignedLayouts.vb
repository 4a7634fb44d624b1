Imports RnD.BusinessLayer.Interfaces.FWB.Model

Namespace FWB.Formulation
    ''' <summary>
    ''' UpdateFormulationLayout takes a nullable source request id. Per its parameter doc, a
    ''' non-null value makes the destination update fully from that source instead of from the new
    ''' and old layouts.
    ''' </summary>
    Public Interface IFormulationAssignedLayouts

        ''' <summary>
        ''' Loads assigned FormulationLayout collection for specified request
        ''' </summary>
        ''' <param name="aRequestId">Id of request to load layouts for</param>
        Function GetAssignedFormulationLayouts(aRequestId As Decimal) As IEnumerable(Of FormulationLayoutDTO)

        ''' <summary>
        ''' Updates assigned FormulationLayout collection for specified request
        ''' </summary>
        ''' <param name="aDestinationRequestId">Id of request to update layouts for</param>
        ''' <param name="aSourceRequestId">Source request Id. If not null, DestinationRequestId is updated fully from sourceRequestId.</param>
        ''' <param name="aNewLayouts">New layout objects</param>
        ''' <param name="aOldLayouts">Old layout objects</param>
        Sub UpdateFormulationLayout(ByVal aDestinationRequestId As Decimal,
                                          aSourceRequestId As Decimal?,
                                          aNewLayouts As IEnumerable(Of FormulationLayoutDTO),
                                          aOldLayouts As IEnumerable(Of FormulationLayoutDTO),
                                 Optional aForceSave As Boolean = False)

        ''' <summary>
        ''' Copies assigned layouts from source to destination request
        ''' </summary>
        ''' <param name="aSourceRequestId">Source request Id</param>
        ''' <param name="aDestinationRequestId">Destination request Id</param>
        Function CopyFormulationAssignedLayouts(aSourceRequestId As Decimal, aDestinationRequestId As Decimal, Optional aForceSave As Boolean = False) As IEnumerable(Of FormulationLayoutDTO)
    End Interface
End Namespace
