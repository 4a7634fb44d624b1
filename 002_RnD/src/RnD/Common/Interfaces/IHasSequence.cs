using RnD.Common.History;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity whose keys are drawn from a sequence of its own (GetSequence(Of T)); it is
    /// auditable, so its WHAT, TR_SEQ and EV_SEQ are implemented through this interface too.
    /// </summary>
    public interface IHasSequence : IAuditable
    {
    }
}
