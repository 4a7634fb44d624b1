namespace RnD.Common.History
{
    /// <summary>
    /// Base of the history header and detail rows: both carry the transaction and event
    /// sequence of the change they record.
    /// </summary>
    public interface IAuditEntity : IEntity
    {
        decimal TR_SEQ { get; set; }
        decimal EV_SEQ { get; set; }
    }
}
