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
            // MENODE tells the RndvScMe children apart under one RndvScPa parent.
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
            // The five-part key matches the key of RndvScPa. For example, SC "S1", PG "G", PGNODE
            // 1, PA "P", PANODE 2 finds exactly one parent.
            var aGroupedEntities = mEntities.GroupBy(x => new
            {
                x.Entity.SC,
                x.Entity.PG,
                x.Entity.PGNODE,
                x.Entity.PA,
                x.Entity.PANODE
            });

            foreach (var item in aGroupedEntities)
            {
                var aStateObject = new StateObject();
                var _itemKey = item.Key;
                aStateObject.Entities = item.ToList();
                // Keeps the MENODE of every child in this group.
                aStateObject.ExcludedIds = aStateObject.Entities.Select(x => x.Entity.MENODE).ToList();
                // The arguments must follow the order of the parent's key columns, or Find fails
                // or returns the wrong row.
                aStateObject.ParentEntity = mParentDbSet.Find(_itemKey.SC, _itemKey.PG, _itemKey.PGNODE, _itemKey.PA, _itemKey.PANODE);
                aStateObject.QueryKeys = new List<EntityKey>
                    {
                        new EntityKey { Name = "SC", Value = _itemKey.SC },
                        new EntityKey { Name = "PG", Value = _itemKey.PG },
                        new EntityKey { Name = "PGNODE", Value = _itemKey.PGNODE },
                        new EntityKey { Name = "PA", Value = _itemKey.PA },
                        new EntityKey { Name = "PANODE", Value = _itemKey.PANODE }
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
                // The comparison also accepts a null HASH_ME on a parent that has never been
                // hashed.
                if (!string.Equals(aHash, aParentEntity.HASH_ME))
                {
                    aParentEntity.HASH_ME = aHash;

                    var aDbEntityEntry = mContext.Entry(aParentEntity);
                    // Added parents are already written in full when saved. Other states are left
                    // alone.
                    if (aDbEntityEntry.State == EntityState.Modified || aDbEntityEntry.State == EntityState.Unchanged)
                    {
                        aDbEntityEntry.Property("HASH_ME").IsModified = true;
                    }
                }
            }
        }

        #endregion
    }
}
