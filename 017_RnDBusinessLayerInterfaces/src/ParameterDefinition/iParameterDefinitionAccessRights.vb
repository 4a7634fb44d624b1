Imports RnD.BusinessLayer.Interfaces.Model
Namespace ParameterDefinition
    ''' <summary>
    ''' Access rights of a parameter definition; id and version are nullable and the result is a
    ''' List.
    ''' </summary>
    Public Interface IParameterDefinitionAccessRights

#Region "Methods"

        ''' <summary>
        ''' Gets the access rights of the given parameter definition
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <param name="aVersion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)

#End Region

        ''' <summary>Saves the access rights: the new list against the old one.</summary>
        Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?)

    End Interface
End Namespace
