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
            // PANODE tells the RndvScPa children apart under one RndvScPg parent.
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
            // SC, PG and PGNODE together make up the RndvScPg key. Leaving one out would merge
            // children of different parents into one group.
            var aGroupedEntities = mEntities.GroupBy(x => new
            {
                x.Entity.SC,
                x.Entity.PG,
                x.Entity.PGNODE
            });

            foreach (var item in aGroupedEntities)
            {
                var aStateObject = new StateObject();
                var _itemKey = item.Key;
                aStateObject.Entities = item.ToList();
                aStateObject.ExcludedIds = aStateObject.Entities.Select(x => x.Entity.PANODE).ToList();
                // The argument order must match the parent's key order.
                aStateObject.ParentEntity = mParentDbSet.Find(_itemKey.SC, _itemKey.PG, _itemKey.PGNODE);
                aStateObject.QueryKeys = new List<EntityKey>
                    {
                        new EntityKey { Name = "SC", Value = _itemKey.SC },
                        new EntityKey { Name = "PG", Value = _itemKey.PG },
                        new EntityKey { Name = "PGNODE", Value = _itemKey.PGNODE }
                    };

                mGroupedEntities.Add(aStateObject);
            }
        }

        protected override void ComputeHashInternal()
        {
            foreach (var item in mGroupedEntities)
            {
                var aHash = GenerateHash(item);

                var aParentEntity = item.ParentEntity;
                // Skipping an equal hash keeps an untouched parent Unchanged, so its concurrency
                // value stays as it is.
                if (!string.Equals(aHash, aParentEntity.HASH_PA))
                {
                    aParentEntity.HASH_PA = aHash;

                    var aDbEntityEntry = mContext.Entry(aParentEntity);
                    if (aDbEntityEntry.State == EntityState.Modified || aDbEntityEntry.State == EntityState.Unchanged)
                    {
                        // Only HASH_PA is flagged, so the other columns of an Unchanged parent are
                        // not marked for update.
                        aDbEntityEntry.Property("HASH_PA").IsModified = true;
                    }
                }
            }
        }

        #endregion
    }
}
