namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity whose changes are checked against the event rules when they are saved.
    /// </summary>
    public interface IEventRules : IEntity
    {
    }
}
