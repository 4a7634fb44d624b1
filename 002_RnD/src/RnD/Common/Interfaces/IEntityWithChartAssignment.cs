namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Marks an object that a chart can be assigned to.
    /// </summary>
    public interface IEntityWithChartAssignment
    {
    }
}
