Imports RnD.BusinessLayer.Interfaces.Model
Namespace Parameter
    ''' <summary>
    ''' The rights come from the parameter definition, so aId and aVersion are the definition's id
    ''' and version. The context and keys select the profile.
    ''' </summary>
    Public Interface IParameterProfileAccessRights

#Region "Methods"

        ''' <summary>
        ''' GEts the accessrights of the parameterdefinition onto the parameterprofile (same for uoms and spreadsheet)
        ''' </summary>
        ''' <param name="aId">ParameterDefinitionId</param>
        ''' <param name="aVersion">ParameterDefinitionVersion</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetHeaders(aId As Decimal?, aVersion As Decimal?, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String) As List(Of AccessRightDTO)

#End Region

    End Interface
End Namespace
