/*
 * Implements IHasher by running a new HashManager over the context's tracked changes.
 */
using RnD.Model.EF;

namespace RnD.Model.Concurrency
{
    public class HashFactory : IHasher
    {
        public void ComputeHashes(RnDConnection aContext)
        {
            new HashManager(aContext).ComputeHashes();
        }
    }
}
