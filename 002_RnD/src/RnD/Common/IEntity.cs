namespace RnD.Common
{
    /// <summary>
    /// Base of every entity of the model. Its values are read through the more specific
    /// interfaces (IAuditable, IHasSequence, ...); ToString gives the text shown for the entity.
    /// </summary>
    public interface IEntity
    {
        string ToString();
    }
}
