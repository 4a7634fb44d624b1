namespace RnD.Common
{
    /// <summary>
    /// Base of every entity of the model. Its values are read through the more specific
    /// interfaces (IAuditable, IHasSequence, ...); the text shown for an entity is its own
    /// ToString override.
    /// </summary>
    public interface IEntity
    {
    }
}
