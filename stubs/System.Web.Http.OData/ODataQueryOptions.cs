// Stand-in for System.Web.Http.OData (the OData v3 query options of ASP.NET Web API), which is not
// served: only the types and members the code uses. 003 names ODataQueryOptions(Of T) in signatures only.
namespace System.Web.Http.OData.Query
{
    /// <summary>The query options ($filter, $orderby, $top, ...) of one OData request.</summary>
    public class ODataQueryOptions
    {
    }

    /// <summary>The query options of a request for entities of type TEntity.</summary>
    public class ODataQueryOptions<TEntity> : ODataQueryOptions
    {
    }
}
