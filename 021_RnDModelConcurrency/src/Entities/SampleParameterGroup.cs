/*
 * Keeps HASH_PA on each parent row in step with its child rows. GroupEntities puts the children
 * into buckets by SC, PG and PGNODE. For each bucket it finds the parent with that key, lists the
 * children's PANODE values as ExcludedIds and stores the key parts as QueryKeys.
 * ComputeHashInternal, which depends on those buckets, hashes each one and writes HASH_PA only
 * when it differs from the stored value.
 */
using System;
using System.Collections.Generic;
using System.Data.Entity;
using System.Linq;
using System.Linq.Expressions;
using RnD.Model.EF;

namespace RnD.Model.Concurrency.Entities
{
    internal class SampleParameterGroup : BaseEntity<RndvScPa, RndvScPg>
    {
        static SampleParameterGroup()
        {
            // PANODE is both the excluding property and the first hashed column. The remaining
            // hashed columns are the two execution dates and SS.
            mExcludingProperty = "x.PANODE";

            mHashedProperties.Add("PANODE");
            mHashedProperties.Add("EXEC_END_DATE");
            mHashedProperties.Add("EXEC_START_DATE");
            mHashedProperties.Add("SS");

            InitPropAccessors();
        }

        internal SampleParameterGroup(RnDConnection aContext)
            : base(aContext)
        {
        }

        #region Methods

        protected override void GroupEntities()
        {
            // The three-part key groups the children by value. For example, rows (S1, P1, 1,
            // PANODE 4) and (S1, P1, 1, PANODE 7) form one bucket with ExcludedIds [4, 7].
            var lGroupedEntities = mEntities.GroupBy(x => new
            {
                x.Entity.SC,
                x.Entity.PG,
                x.Entity.PGNODE
            });

            foreach (var item in lGroupedEntities)
            {
                var lStateObject = new StateObject();
                var lItemKey = item.Key;
                lStateObject.Entities = item.ToList();
                lStateObject.ExcludedIds = lStateObject.Entities.Select(x => x.Entity.PANODE).ToList();
                // SC, PG and PGNODE must be passed in the parent's key order, because Find binds
                // them by position.
                lStateObject.ParentEntity = mParentDbSet.Find(lItemKey.SC, lItemKey.PG, lItemKey.PGNODE);
                lStateObject.QueryKeys = new List<EntityKey>
                    {
                        new EntityKey { Name = "SC", Value = lItemKey.SC },
                        new EntityKey { Name = "PG", Value = lItemKey.PG },
                        new EntityKey { Name = "PGNODE", Value = lItemKey.PGNODE }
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
                // When the hashes match, nothing is written. The hash changes only when a hashed
                // column of the bucket differs.
                if (!string.Equals(lHash, lParentEntity.HASH_PA))
                {
                    lParentEntity.HASH_PA = lHash;

                    var lDbEntityEntry = mContext.Entry(lParentEntity);
                    // Only tracked existing rows get an explicit flag, because Added rows insert
                    // every column anyway. Setting IsModified on an Unchanged entry makes the
                    // whole entry Modified.
                    if (lDbEntityEntry.State == EntityState.Modified || lDbEntityEntry.State == EntityState.Unchanged)
                    {
                        lDbEntityEntry.Property("HASH_PA").IsModified = true;
                    }
                }
            }
        }

        #endregion
    }
}
