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

    End Interface
End Namespace
