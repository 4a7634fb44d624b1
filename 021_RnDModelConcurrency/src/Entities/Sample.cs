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
        /// Each subclass closes BaseEntity over its own type pair, so these static lists are not
        /// shared with the other subclasses.
        /// </summary>
        static Sample()
        {
            // Names the child node column used to tell the children apart within one parent.
            mExcludingProperty = "x.PGNODE";

            // The hash covers only these four child columns. A change to any other column leaves
            // the parent's hash unchanged.
            mHashedProperties.Add("PGNODE");
            mHashedProperties.Add("EXEC_END_DATE");
            mHashedProperties.Add("EXEC_START_DATE");
            mHashedProperties.Add("SS");

            // Called after the names are added so the accessors are built for the full list.
            InitPropAccessors();
        }

        internal Sample(RnDConnection aContext)
            : base(aContext)
        {
        }

        #region Methods

        /// <summary>
        /// Children are grouped by SC alone, because one RndvSc row owns every RndvScPg row with
        /// that SC.
        /// </summary>
        protected override void GroupEntities()
        {
            var aGroupedEntities = mEntities.GroupBy(x => new
            {
                x.Entity.SC
            });

            foreach (var item in aGroupedEntities)
            {
                var aStateObject = new StateObject();
                var _itemKey = item.Key;
                aStateObject.Entities = item.ToList();
                // Records the PGNODE of each child already held here, so these children can be
                // told apart from the rest of the group.
                aStateObject.ExcludedIds = aStateObject.Entities.Select(x => x.Entity.PGNODE).ToList();
                // Find checks the context's tracked entities before querying, so a parent already
                // loaded and edited is the one that gets updated.
                aStateObject.ParentEntity = mParentDbSet.Find(_itemKey.SC);
                aStateObject.QueryKeys = new List<EntityKey>
                    {
                        new EntityKey { Name = "SC", Value = _itemKey.SC }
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
                // The hash is written only when it differs, so an unchanged group never changes
                // the parent's stored hash.
                if (!string.Equals(aHash, aParentEntity.HASH_PG))
                {
                    aParentEntity.HASH_PG = aHash;

                    var aDbEntityEntry = mContext.Entry(aParentEntity);
                    // An Added parent is inserted with all its columns, so only Modified and
                    // Unchanged parents need the column flagged explicitly.
                    if (aDbEntityEntry.State == EntityState.Modified || aDbEntityEntry.State == EntityState.Unchanged)
                    {
                        // Flagging HASH_PG moves an Unchanged parent to Modified, so the new hash
                        // is saved.
                        aDbEntityEntry.Property("HASH_PG").IsModified = true;
                    }
                }
            }
        }

        #endregion
    }
}
