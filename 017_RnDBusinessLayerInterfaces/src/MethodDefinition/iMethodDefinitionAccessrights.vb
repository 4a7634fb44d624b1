Imports RnD.BusinessLayer.Interfaces.Model

Namespace MethodDefinition
    ''' <summary>
    ''' Access rights of a method definition; id and version are nullable and the result is a List.
    ''' </summary>
    Public Interface IMethodDefinitionAccessRights

#Region "Methods"

        ''' <summary>
        ''' Gets the access rights of the given method definition
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <param name="aVersion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)

#End Region

    End Interface
End Namespace
