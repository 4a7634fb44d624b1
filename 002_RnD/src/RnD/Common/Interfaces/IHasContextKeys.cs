/*
 * Five string context keys, numbered one to five, each set and read independently.
 */
namespace RnD.Common.Interfaces
{
    public interface IHasContextKeys
    {
        string CONTEXT_KEY1 { get; set; }
        string CONTEXT_KEY2 { get; set; }
        string CONTEXT_KEY3 { get; set; }
        string CONTEXT_KEY4 { get; set; }
        string CONTEXT_KEY5 { get; set; }
    }
}
