Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Namespace LifeCycle
    ''' <summary>
    ''' Write operations for status transitions. Save covers both insert and update. UpdateActions
    ''' works on the RndvLcTr entity rather than a DTO, so callers need an entity from the data
    ''' model.
    ''' </summary>
    Public Interface IStatusTransition

#Region "Methods"

        ''' <summary>
        ''' Does an insert or update from a StatusTransitionDTO given aStatusTransition
        ''' </summary>
        ''' <param name="aLifeCycleTransition"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Save(aLifeCycleTransition As StatusTransitionDTO) As StatusTransitionDTO

        ''' <summary>
        ''' Deletes a RndvLcTr out of the database given an aStatusTransition
        ''' </summary>
        ''' <param name="aLifeCycleTransition"></param>
        ''' <remarks></remarks>
        Sub Delete(aLifeCycleTransition As StatusTransitionDTO)

        ''' <summary>
        ''' Updates the actions of a given RndvLcTr
        ''' </summary>
        ''' <param name="aLifeCycleTransition"></param>
        ''' <param name="aActions"></param>
        ''' <remarks></remarks>
        Sub UpdateActions(aLifeCycleTransition As RndvLcTr, aActions As IEnumerable(Of String))

#End Region

    End Interface
End Namespace
