namespace RnD.Common.Enums
{
    /// <summary>
    /// Ids (RNDV_SS.SS) of the system statuses that code looks up by name. Values as the code
    /// that uses the ids directly: 1000002 is the initial status a life cycle starts from
    /// (RnDConnection fills it in), 1000003 the status a newly inserted configurational object takes.
    /// </summary>
    public enum SystemStatus
    {
        /// <summary>The initial status of a life cycle; its first transition gives a new object's status.</summary>
        Initial = 1000002,
        /// <summary>The same initial status, under the name some callers give it.</summary>
        Prototype = Initial,
        /// <summary>The status a newly inserted configurational object takes, with its flags.</summary>
        Active = 1000003,
    }
}
