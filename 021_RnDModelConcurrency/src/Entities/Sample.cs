/*
 * Keeps a hash on each parent row in step with the child rows in mEntities. GroupEntities puts the
 * children into buckets by SC, loads each bucket's parent through mParentDbSet, and records the
 * bucket's PGNODE values and SC key in a StateObject. ComputeHashInternal then hashes each bucket
 * and writes the result to the parent's HASH_PG only when it differs. Grouping must run first,
 * because hashing only walks mGroupedEntities.
 */
using System;
using System.Collections.Generic;
using System.Data.Entity;
using System.Linq;
using System.Linq.Expressions;
using RnD.Model.EF;

namespace RnD.Model.Concurrency.Entities
{
    internal class Sample : BaseEntity<RndvScPg, RndvSc>
    {
        /// <summary>
        /// The static constructor runs once, before the type is first used. It names PGNODE as the
        /// excluding property and lists PGNODE, the two execution dates and SS as the hashed
        /// columns.
        /// </summary>
        static Sample()
        {
            mExcludingProperty = "x.PGNODE";

            mHashedProperties.Add("PGNODE");
            mHashedProperties.Add("EXEC_END_DATE");
            mHashedProperties.Add("EXEC_START_DATE");
            mHashedProperties.Add("SS");

            InitPropAccessors();
        }

        internal Sample(RnDConnection aContext)
            : base(aContext)
        {
        }

        #region Methods

        protected override void GroupEntities()
        {
            var lGroupedEntities = mEntities.GroupBy(x => new
            {
                x.Entity.SC
            });

            foreach (var item in lGroupedEntities)
            {
                var lStateObject = new StateObject();
                var lItemKey = item.Key;
                lStateObject.Entities = item.ToList();
                lStateObject.ExcludedIds = lStateObject.Entities.Select(x => x.Entity.PGNODE).ToList();
                // Find looks for an already tracked parent and queries the database only if none
                // is found.
                lStateObject.ParentEntity = mParentDbSet.Find(lItemKey.SC);
                lStateObject.QueryKeys = new List<EntityKey>
                    {
                        new EntityKey { Name = "SC", Value = lItemKey.SC }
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
                // If the stored and computed hashes are equal, the parent is left untouched and no
                // update is queued. string.Equals also treats two nulls as equal.
                if (!string.Equals(lHash, lParentEntity.HASH_PG))
                {
                    lParentEntity.HASH_PG = lHash;

                    var lDbEntityEntry = mContext.Entry(lParentEntity);
                    // Added entities are inserted with every column, so only existing tracked rows
                    // need the flag. Marking a property on an Unchanged entry moves the entry to
                    // Modified, so the new hash is saved.
                    if (lDbEntityEntry.State == EntityState.Modified || lDbEntityEntry.State == EntityState.Unchanged)
                    {
                        lDbEntityEntry.Property("HASH_PG").IsModified = true;
                    }
                }
            }
        }

        #endregion
    }
}
