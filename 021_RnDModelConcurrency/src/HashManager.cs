/*
 * Routes each pending entity change to a per-type hashing handler, then runs the handlers in a
 * fixed order.
 */
using System.Data.Entity.Core.Objects;
using System.Linq;
using RnD.Model.Concurrency.Entities;
using RnD.Model.EF;

namespace RnD.Model.Concurrency
{
    /// <summary>
    /// Collects the added, modified and deleted entries of one context and writes a fingerprint of
    /// the child rows onto each affected parent.
    /// </summary>
    internal class HashManager
    {
        private readonly RnDConnection mContext;
        private readonly SampleParameter mSampleParameter;
        private readonly SampleParameterGroup mSampleParameterGroup;
        private readonly Sample mSample;
        /// <summary>
        /// One handler per entity type, all on the same context, so their queries and updates see
        /// the same tracked state.
        /// </summary>
        private readonly Request mRequest;

        internal HashManager(RnDConnection aContext)
        {
            mContext = aContext;

            mSampleParameter = new SampleParameter(mContext);
            mSampleParameterGroup = new SampleParameterGroup(mContext);
            mSample = new Sample(mContext);
            mRequest = new Request(mContext);
        }

        public void ComputeHashes()
        {
            // Mapping must finish first, since each handler's ComputeHash works only on the
            // entries handed to it.
            MapEntities();
            ComputeHashInOrder();
        }

        private void MapEntities()
        {
            // Deleted entries are collected too, so removing a child row alone puts its parent in
            // this batch.
            var lEntityStates = mContext.ObjectContext.ObjectStateManager.GetObjectStateEntries(System.Data.Entity.EntityState.Added | System.Data.Entity.EntityState.Modified | System.Data.Entity.EntityState.Deleted)
                .ToList();

            lEntityStates.ForEach(x =>
            {
                var lEntity = x.Entity;
                // GetObjectType maps a runtime proxy type to its entity type, so proxied entities
                // also match a handler's Type.
                var lEntityType = ObjectContext.GetObjectType(lEntity.GetType());

                // A handler whose Type is null because configuration disables it never matches,
                // and its entries are ignored.
                if (lEntityType == SampleParameter.Type)
                {
                    // The entry state is kept so that MergeValues can drop deleted rows.
                    mSampleParameter.AddEntity(new SampleParameter.EntityWrapper {Entity = (RndvScMe) lEntity, State = x.State});
                    return;
                }
                if (lEntityType == SampleParameterGroup.Type)
                {
                    mSampleParameterGroup.AddEntity(new SampleParameterGroup.EntityWrapper {Entity = (RndvScPa) lEntity, State = x.State});
                    return;
                }
                if (lEntityType == Sample.Type)
                {
                    mSample.AddEntity(new Sample.EntityWrapper {Entity = (RndvScPg) lEntity, State = x.State});
                    return;
                }
                if (lEntityType == Request.Type)
                {
                    mRequest.AddEntity(new Request.EntityWrapper {Entity = (RndvSc) lEntity, State = x.State});
                }
            });
        }

        /// <summary>
        /// Entries a handler marks modified here are not collected again, because mapping ran once
        /// beforehand; each handler sees only what MapEntities gave it.
        /// </summary>
        private void ComputeHashInOrder()
        {
            mSampleParameter.ComputeHash();
            mSampleParameterGroup.ComputeHash();
            mSample.ComputeHash();
            mRequest.ComputeHash();
        }
    }
}
