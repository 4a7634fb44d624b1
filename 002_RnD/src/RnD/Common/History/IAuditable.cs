/*
 * Contract for auditable entities: operation code, two sequence numbers, description and a history
 * switch.
 */
namespace RnD.Common.History
{
    public interface IAuditable : IEntity
    {
        string WHAT { get; set; }
        decimal TR_SEQ { get; set; }
        decimal EV_SEQ { get; set; }
        bool EnableHistory { get; set; }
        string WHAT_DESCRIPTION { get; set; }
    }
}
