namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity whose keys are drawn from a sequence of its own (GetSequence(Of T)). Many such
    /// entities (condition, contact, document, ...) keep no WHAT/TR_SEQ/EV_SEQ of their own, so
    /// the audit values come through IAuditable where an entity has them.
    /// </summary>
    public interface IHasSequence : IEntity
    {
    }
}
