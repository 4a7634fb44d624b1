/*
 * Audit record for one property change, with old and new values as text.
 */
namespace RnD.Common.History
{
    public interface IExtendedAuditEntity : IAuditEntity
    {
        string PROPERTY { get; set; }
        string OLD_VALUE { get; set; }
        string NEW_VALUE { get; set; }
    }
}
