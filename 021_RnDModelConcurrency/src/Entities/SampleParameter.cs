/*
 * Keeps HASH_ME on each parent row in step with its child rows. GroupEntities puts the children
 * into buckets by the five-part key SC, PG, PGNODE, PA, PANODE. It loads the parent with that key
 * and stores the bucket's MENODE values as ExcludedIds and the key as QueryKeys.
 * ComputeHashInternal hashes each bucket with GenerateHash and overwrites the parent's HASH_ME
 * only when the value changed, so it must run after GroupEntities.
 */
using System;
using System.Collections.Generic;
using System.Data.Entity;
using System.Linq;
using System.Linq.Expressions;
using RnD.Model.EF;

namespace RnD.Model.Concurrency.Entities
{
    internal class SampleParameter : BaseEntity<RndvScMe, RndvScPa>
    {
        static SampleParameter()
        {
            mExcludingProperty = "x.MENODE";

            mHashedProperties.Add("MENODE");
            mHashedProperties.Add("EXEC_END_DATE");
            mHashedProperties.Add("EXEC_START_DATE");
            mHashedProperties.Add("SS");

            InitPropAccessors();
        }

        internal SampleParameter(RnDConnection aContext)
            : base(aContext)
        {
        }

        #region Methods

        protected override void GroupEntities()
        {
            // Anonymous types compare by value, so rows with equal values in all five fields share
            // one bucket. For example, two rows that differ only in MENODE (1 and 2) form one
            // group with ExcludedIds [1, 2].
            var lGroupedEntities = mEntities.GroupBy(x => new
            {
                x.Entity.SC,
                x.Entity.PG,
                x.Entity.PGNODE,
                x.Entity.PA,
                x.Entity.PANODE
            });

            foreach (var item in lGroupedEntities)
            {
                var lStateObject = new StateObject();
                var lItemKey = item.Key;
                lStateObject.Entities = item.ToList();
                lStateObject.ExcludedIds = lStateObject.Entities.Select(x => x.Entity.MENODE).ToList();
                // The key values passed to Find must be in the parent's primary-key order, because
                // Find matches them by position.
                lStateObject.ParentEntity = mParentDbSet.Find(lItemKey.SC, lItemKey.PG, lItemKey.PGNODE, lItemKey.PA, lItemKey.PANODE);
                // QueryKeys repeats the bucket key as name/value pairs, in the same order as the
                // Find call. This keeps the two in step when a key part is added or removed.
                lStateObject.QueryKeys = new List<EntityKey>
                    {
                        new EntityKey { Name = "SC", Value = lItemKey.SC },
                        new EntityKey { Name = "PG", Value = lItemKey.PG },
                        new EntityKey { Name = "PGNODE", Value = lItemKey.PGNODE },
                        new EntityKey { Name = "PA", Value = lItemKey.PA },
                        new EntityKey { Name = "PANODE", Value = lItemKey.PANODE }
                    };

                mGroupedEntities.Add(lStateObject);
            }
        }

        protected override void ComputeHashInternal()
        {
            foreach (var item in mGroupedEntities)
            {
                var lHash = GenerateHash(item);

                var lParentEntity = item.ParentEntity;
                // A parent whose HASH_ME already equals the new hash gets no write, so no needless
                // update reaches the database.
                if (!string.Equals(lHash, lParentEntity.HASH_ME))
                {
                    lParentEntity.HASH_ME = lHash;

                    var lDbEntityEntry = mContext.Entry(lParentEntity);
                    // Added parents are inserted in full and are skipped here. For Unchanged ones,
                    // flagging HASH_ME moves the entry to Modified, so the changed hash is
                    // included in the next save.
                    if (lDbEntityEntry.State == EntityState.Modified || lDbEntityEntry.State == EntityState.Unchanged)
                    {
                        lDbEntityEntry.Property("HASH_ME").IsModified = true;
                    }
                }
            }
        }

        #endregion
    }
}
