namespace RnD.Common.Interfaces
{
    /// <summary>
    /// A stub handed between the data model and the business layer.
    /// </summary>
    public interface IBaseStub
    {
    }
}
