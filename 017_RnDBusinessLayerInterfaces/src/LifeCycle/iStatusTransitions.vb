Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Interfaces

Namespace LifeCycle
    ''' <summary>
    ''' Read-only queries for status transitions, all returning IQueryable. Overloads select
    ''' transitions by source status and life cycle, by life cycle alone, by a status-changing
    ''' entity, or by a helper DTO. Where the life cycle version is omitted it defaults to 1, which
    ''' is not necessarily the newest version, so pass the version whenever a later one may exist.
    ''' </summary>
    Public Interface IStatusTransitions

#Region "Methods"

        ''' <summary>
        ''' Gets StatusTransitionDTOs given aLifeCycleId and aLifeCycleVersion
        ''' </summary>
        ''' <returns>LRtr LINQ statement</returns>
        ''' <remarks></remarks>
        Function GetHeaders(ssFrom As Decimal?, lifeCycleId As Decimal?, Optional lifeCycleVersion As Decimal = 1) As IQueryable(Of StatusTransitionDTO)

        ''' <summary>
        '''  Gets StatusTransitionDTOs given aggregated data of the aEntity
        ''' </summary>
        ''' <param name="aEntity">The Entity which aggregates the needed data.</param>
        ''' <returns>LRtr LINQ statement.</returns>
        ''' <remarks></remarks>
        Function GetHeaders(aEntity As IStatusChangingEntity) As IQueryable(Of StatusTransitionDTO)

        ''' <summary>
        ''' Gets StatusTransitionDTOs
        ''' </summary>
        ''' <returns>RnDVLCTr LINQ statement</returns>
        Function GetHeaders() As IQueryable(Of StatusTransitionDTO)

        ''' <summary>
        ''' Gets StatusTransitionDTOs given data of the aStatusChangeHelperDto
        ''' </summary>
        ''' <param name="aStatusChangeHelperDto">Object which aggregates the needed data.</param>
        ''' <returns>LRtr LINQ statement.</returns>
        ''' <remarks></remarks>
        Function GetHeaders(aStatusChangeHelperDto As StatusChangeHelperDTO) As IQueryable(Of StatusTransitionDTO)

        ''' <summary>
        ''' Gets StatusTransitionDTOs given aLifeCycleId and aLifeCycleVersion
        ''' </summary>
        ''' <returns>LRtr LINQ statement</returns>
        ''' <remarks></remarks>
        Function GetHeaders(lifeCycleId As Decimal?, Optional lifeCycleVersion As Decimal = 1) As IQueryable(Of StatusTransitionDTO)

        ''' <summary>
        '''  Gets StatusTransitionDTOs given data of the aStatusChangeHelperDto
        '''  where Name is 'Approve' or 'Reject'
        ''' </summary>
        ''' <returns>LRtr LINQ statement</returns>
        ''' <remarks></remarks>
        Function GetApproveRejectTransitions(aStatusChangeHelperDto As StatusChangeHelperDTO) As IQueryable(Of StatusTransitionDTO)

        ''' <summary>
        ''' Gets the list off all statustransitionconditions
        ''' </summary>
        ''' <returns>LRpty linq statement</returns>
        ''' <remarks></remarks>
        Function GetAllStatusTransitionConditions() As IQueryable(Of String)

        ''' <summary>
        ''' Gets the list of authorization functions
        ''' </summary>
        ''' <returns>LRpty linq statement</returns>
        ''' <remarks></remarks>
        Function GetAuthorizationFunctions() As IQueryable(Of String)

#End Region

    End Interface
End Namespace
