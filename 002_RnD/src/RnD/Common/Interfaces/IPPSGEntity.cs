namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Row of a parameter profile / parameter group grid (PPSG) of an info field; its changes
    /// are audited with their own WHAT strings (IHistorySetter).
    /// </summary>
    public interface IPPSGEntity : History.IAuditable
    {
    }

    /// <summary>
    /// PPSG row or cell whose parent is an info field; its history rows carry no info field
    /// value (HistoryManager).
    /// </summary>
    public interface IHasPpsgInfoFieldParent : IEntity
    {
    }
}
