/*
 * Hashes a batch's pending RndvSc rows per linked RndvRq and writes the result to that request's
 * HASH_SC column. GroupEntities finds each request linked through RndvRqSc to a pending row. It
 * loads the other stored rows of all those requests in one query and caches them per request id.
 * ExecuteQuery then serves GenerateHash from that cache instead of querying once per request.
 * InitStatics runs once for the type to fix the hashed columns and build the bulk query.
 */
using System.Collections.Generic;
using System.Data.Entity;
using System.Linq;
using RnD.Common;
using RnD.Model.EF;

namespace RnD.Model.Concurrency.Entities
{
    internal class Request : BaseEntity<RndvSc, RndvRq>
    {
        #region Static methods & fields
        /// <summary>
        /// Stored rows per request id, filled by GetSampleData; a request with no other stored rows
        /// has no entry.
        /// </summary>
        private readonly Dictionary<decimal, Values[]> mDbEntities = new Dictionary<decimal, Values[]>();

        private static readonly string mQuery = InitStatics();
        #endregion

        internal Request(RnDConnection aContext) : base(aContext) { }

        protected override void GroupEntities()
        {
            // A sample linked to several requests lands in each of their groups.
            var lScIds = mEntities.Select(x => x.Entity.SC).ToList();
            var lGroups = mContext.RndvRq.Join(mContext.RndvRqSc.Where(x => lScIds.Contains(x.SC)),
                    r => r.RQ, s => s.RQ, (r, j) => new {RQ = r, SC = j.SC})
                .ToList();

            if (lGroups.Count > 0)
            {
                var lReqIds = lGroups.Select(x => x.RQ.RQ).Distinct().ToList();

                // One query covers all requests. The SC filter keeps pending rows out of the
                // stored set, so those rows come only from memory.
                GetSampleData(lReqIds, lScIds);

                foreach (var lGroup in lGroups.GroupBy(x => x.RQ.RQ))
                {
                    // QueryKeys and ExcludedIds stay unset because the overridden ExecuteQuery
                    // does not use them.
                    var lSampleGroup = new StateObject
                    {
                        Entities = new List<EntityWrapper>()
                    };

                    using (var lEnum = lGroup.GetEnumerator())
                    {
                        decimal lScId;

                        // A GroupBy group is never empty, so the first MoveNext always succeeds
                        // and supplies the parent before the loop.
                        lEnum.MoveNext();
                        lSampleGroup.ParentEntity = lEnum.Current.RQ;
                        do
                        {
                            lScId = lEnum.Current.SC;
                            // Each SC here came from lScIds, so a wrapper is found; the first
                            // match is taken.
                            lSampleGroup.Entities.Add(mEntities.FirstOrDefault(s => s.Entity.SC == lScId));
                        } while (lEnum.MoveNext());
                    }
                    mGroupedEntities.Add(lSampleGroup);
                }
            }
        }

        protected override void ComputeHashInternal()
        {
            foreach (var lSampleGroup in mGroupedEntities)
            {
                var lNewHash = GenerateHash(lSampleGroup);
                var lReq = lSampleGroup.ParentEntity;

                // Only a changed hash touches the entity, so requests whose hash is unchanged are
                // not marked for update.
                if (!string.Equals(lNewHash, lReq.HASH_SC))
                {
                    lReq.HASH_SC = lNewHash;
                    var lEntry = mContext.Entry(lReq);
                    // Added entries are inserted with all their values; for existing tracked rows
                    // the column is flagged explicitly so it is part of the update.
                    if (lEntry.State == EntityState.Modified || lEntry.State == EntityState.Unchanged)
                    {
                        lEntry.Property("HASH_SC").IsModified = true;
                    }
                }
            }
        }

        protected override Values[] ExecuteQuery(StateObject aObject)
        {
            Values[] lResult;
            // A request whose linked rows are all pending has no cache entry and hashes only the
            // in-memory rows.
            if (!mDbEntities.TryGetValue(aObject.ParentEntity.RQ, out lResult))
            {
                return new Values[0];
            }
            return lResult;
            
        }

        private void GetSampleData(List<decimal> aRqIds, List<decimal> aScIds)
        {
            // Example: requests 1 and 2 with pending samples 10 and 11 give "... WHERE rq.RQ IN
            // {1,2} AND x.SC NOT IN {10,11}".
            var lQueryStr = string.Format(
                mQuery, 
                string.Join(",", aRqIds), 
                string.Join(",", aScIds));

            var lResultValues = mContext.ObjectContext.CreateQuery<System.Data.Common.DbDataRecord>(lQueryStr).ToList();

            Dictionary<decimal, List<string[]>> lGroupedValues = new Dictionary<decimal, List<string[]>>();
            int lColCount = mHashedProperties.Count;

            foreach (var val in lResultValues)
            {
                // Column 0 is the request id; the hashed values follow in columns 1..n and shift
                // down by one into the row array.
                var lRequestId = val.GetDecimal(0);
                var lArray = new string[lColCount];
                List<string[]> lRequestRows;
                if (!lGroupedValues.TryGetValue(lRequestId, out lRequestRows))
                {
                    lRequestRows = new List<string[]>();
                    lGroupedValues.Add(lRequestId, lRequestRows);
                }
                lRequestRows.Add(lArray);
                for (int i = 1; i <= lColCount; i++)
                {
                    object lVal = val.GetValue(i);
                    if (!System.DBNull.Value.Equals(lVal))
                    {
                        lArray[i-1] = lVal.ToString();
                    }
                }
            }
            foreach (var lValue in lGroupedValues)
            {
                var lDb = lValue.Value;
                var lCount = lDb.Count;
                var lVals = new Values[lCount];

                for (int i = 0; i < lCount; i++)
                {
                    // This constructor sets each row's key from its SC value.
                    lVals[i] = new Values(lDb[i]);
                }
                
                // Each request id occurs once in lGroupedValues, so Add never meets a duplicate
                // within one call.
                mDbEntities.Add(lValue.Key, lVals);
            }
        }

        /// <summary>
        /// The order of the Add calls fixes the column order; SC comes first because Values uses
        /// column 0 as the sort key.
        /// </summary>
        private static string InitStatics()
        {
            // Names the column the base query filters with NOT IN.
            mExcludingProperty = "x.SC";
            mHashedProperties.Add("SC");
            mHashedProperties.Add("EXEC_END_DATE");
            mHashedProperties.Add("EXEC_START_DATE");
            mHashedProperties.Add("SS");
            // Must follow the Adds; it also fills the base template, which this class does not use
            // because ExecuteQuery is overridden.
            InitPropAccessors();

            return "SELECT rq.RQ," + mAlias + string.Join("," + mAlias, mHashedProperties) +
                     " FROM RnDConnection." + Type.Name + " AS " + mAlias[0] +
                   " INNER JOIN RnDConnection.RndvRqSc AS rq ON " + mAlias + "SC = rq.SC" +
                   " WHERE rq.RQ IN {{{0}}} AND " + mAlias + "SC NOT IN {{{1}}}";
        }
    }
}
