Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums


Namespace Parameter
    ''' <summary>
    ''' Queries over parameter profiles, mostly returned as IQueryable. GetFull returns every
    ''' version, not only the active one. UpdateParameterProfile takes both the edited and the
    ''' original state.
    ''' </summary>
    Public Interface IParameterProfiles


#Region "Methods"

        ''' <summary>
        ''' Gets a list of all headers for the structure tree (one/parameterSection of selectresult is considered as an incomplete DTO like a complete DTO).
        ''' The table name param is used to select a subset of result (only applicable for tablename 'INPT', all records are fetched for other tableNames)
        ''' </summary>
        ''' <returns>LRpra LINQ statement</returns>
        Function GetHeader() As IQueryable(Of ParameterProfileHeaderDTO)

        ''' <summary>
        ''' Gets all the attributes of a parameterProfileTable
        ''' </summary>
        ''' <returns>LRpra_RND_Dv_Att LINQ statement</returns>
        Function GetHeadersAttributes() As IQueryable(Of ParameterProfileFullDTO)

        ''' <summary>
        ''' Gets all the full parameterProfile entities, all versions
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetFull() As IQueryable(Of ParameterProfileFullDTO)

        ''' <summary>
        ''' Applies the given OData query options to the full profile DTOs.
        ''' </summary>
        Function GetHeaders(aOqo As ODataQueryOptions(Of ParameterProfileFullDTO)) As IQueryable(Of ParameterProfileFullDTO)

        ''' <summary>
        ''' Gets the full parameterprofiles and joins them with their parameterdefinition (level1)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetParameterProfilesParameterDefinitions() As IQueryable(Of ParameterProfileFullDTO)

        ''' <summary>
        ''' Updates the parameterProfile given the old & new data
        ''' </summary>
        ''' <param name="aNewParameterProfile"></param>
        ''' <param name="aOldParameterProfile"></param>
        ''' <remarks></remarks>
        Sub UpdateParameterProfile(aNewParameterProfile As ParameterProfileFullDTO, aOldParameterProfile As ParameterProfileFullDTO)

#End Region

    End Interface
End Namespace
