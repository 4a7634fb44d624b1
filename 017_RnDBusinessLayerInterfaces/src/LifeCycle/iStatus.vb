Imports RnD.BusinessLayer.Interfaces.Model

Namespace LifeCycle
    ''' <summary>
    ''' CRUD contract for a single status. Save is for new statuses. Update is for existing ones and
    ''' needs both the edited and the original state. Save and Update each return a StatusDTO.
    ''' </summary>
    Public Interface IStatus

#Region "Methods"

        ''' <summary>
        ''' Returns a filled status according to a given aStatusId
        ''' </summary>
        ''' <param name="aStatusId"></param>
        ''' <returns>StatusDTO</returns>
        ''' <remarks></remarks>
        Function GetHeader(aStatusId As Decimal?) As StatusDTO

        ''' <summary>
        ''' Returns an empty status
        ''' </summary>
        ''' <returns>StatusDTO</returns>
        ''' <remarks></remarks>
        Function GetEmpty() As StatusDTO

        ''' <summary>
        ''' Saves a new aStatus
        ''' </summary>
        ''' <param name="aStatus"></param>
        ''' <returns>StatusDTO</returns>
        ''' <remarks></remarks>
        Function Save(aStatus As StatusDTO) As StatusDTO

        ''' <summary>
        ''' Updates an existing aStatus
        ''' </summary>
        ''' <param name="aNewStatus"></param>
        ''' <param name="aOldStatus"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Update(aNewStatus As StatusDTO, aOldStatus As StatusDTO) As StatusDTO

        ''' <summary>
        ''' Deletes an existing aStatus
        ''' </summary>
        ''' <param name="aStatus"></param>
        ''' <remarks></remarks>
        Sub Delete(aStatus As StatusDTO)

#End Region

    End Interface
End Namespace
