namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Read-only unit; IHasUnitAndFormat declares a settable Unit.
    /// </summary>
    public interface IEntityWithUnit : IEntity
    {
        // ReSharper disable once UnusedMemberInSuper.Global
        string Unit { get; }
    }
}
