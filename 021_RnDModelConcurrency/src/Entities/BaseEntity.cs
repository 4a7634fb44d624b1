/*
 * Computes an MD5 fingerprint of a parent's child rows by combining the pending children held in
 * memory with the other child rows stored in the database. A derived class fills mHashedProperties
 * and calls InitPropAccessors, which builds one compiled string getter per property and the Entity
 * SQL select. The derived class also implements GroupEntities to bundle pending children under
 * their parent, and ComputeHashInternal to store each result. ComputeHash runs those two steps in
 * that order. GenerateHash queries the stored rows, merges them with the pending ones, sorts by
 * the first column and hashes the dash-joined values. Static fields exist once per closed generic
 * type, so each derived entity pair keeps its own property list, getters and query.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data.Common;
using System.Data.Entity;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Reflection.Emit;
using System.Security.Cryptography;
using System.Text;
using RnD.Common;
using RnD.Model.EF;

namespace RnD.Model.Concurrency.Entities
{
    /// <summary>
    /// T is the child entity type whose rows are hashed, and Tparent is the entity that receives
    /// the hash; both come from a derived class's generic arguments.
    /// </summary>
    internal abstract class BaseEntity<T, Tparent>
        where T : IEntity
        where Tparent : class, IEntity
    {
        #region Fields

        private const string mSeparator = "-";
        private static readonly ValuesSorter mSorter = new ValuesSorter();
        private static readonly Encoding mEncoding = Encoding.UTF8;
        /// <summary>
        /// Byte length of the UTF-8 preamble (three bytes), used in the size threshold of
        /// GenerateHashInternal.
        /// </summary>
        private static readonly int mPreambleLen = mEncoding.GetPreamble().Length;
        /// <summary>
        /// Compiled getters in the same order as mHashedProperties, so index i of every row holds
        /// property i.
        /// </summary>
        private static readonly List<Func<T, string>> mPropAccessors = new List<Func<T, string>>();
        /// <summary>
        /// Entity SQL template built by InitPropAccessors: {0} takes the key filter, {1} the
        /// excluded column and {2} the excluded ids inside a multiset literal.
        /// </summary>
        private static string mQuery;
        protected const string mAlias = "x.";
        protected static string mExcludingProperty;
        /// <summary>
        /// Column order matters: Values.SetKey parses the first property's value as the int sort
        /// key.
        /// </summary>
        protected static readonly List<string> mHashedProperties = new List<string>();

        /// <summary>
        /// The static constructor sets this to T only when hashing is enabled for this pair.
        /// HashManager compares entry types against it, so while it is null no entry is routed to
        /// this class.
        /// </summary>
        internal static readonly Type Type;

        protected readonly DbSet<Tparent> mParentDbSet;
        protected readonly List<EntityWrapper> mEntities = new List<EntityWrapper>();
        protected readonly List<StateObject> mGroupedEntities = new List<StateObject>();
        protected readonly RnDConnection mContext;

        protected abstract void GroupEntities();
        protected abstract void ComputeHashInternal();

        #endregion
        static BaseEntity()
        {
            string lValue = ConfigurationManager.AppSettings["DisableHashFor"];

            // A missing, blank or one-character setting returns before Type is assigned, leaving
            // it null.
            if (string.IsNullOrWhiteSpace(lValue) || lValue.Length < 2)
            {
                return;
            }


            Type lParentType = typeof(Tparent);
            string lParentTypeName = lParentType.Name;

            // Only the last two characters of the parent type name are matched. For a parent named
            // RndvRq the setting is searched for "Rq", ignoring case, and a match leaves Type
            // null.
            lParentTypeName = lParentTypeName.Substring(lParentTypeName.Length - 2, 2);

            if (lValue.IndexOf(lParentTypeName, StringComparison.InvariantCultureIgnoreCase) == -1)
            {
                Type = typeof (T);
            }
        }

        internal BaseEntity(RnDConnection aContext)
        {
            mContext = aContext;
            mParentDbSet = aContext.Set<Tparent>();
        }

        internal void ComputeHash()
        {
            // An empty batch skips grouping, so no database query runs.
            if (mEntities.Count <= 0)
            {
                return;
            }
            // Grouping must come first, because ComputeHashInternal walks the StateObjects that
            // GroupEntities adds to mGroupedEntities.
            GroupEntities();
            ComputeHashInternal();
        }

        internal void AddEntity(EntityWrapper aEntity)
        {
            mEntities.Add(aEntity);
        }

        protected string GenerateHash(StateObject aEntity)
        {
            var lDbValues = ExecuteQuery(aEntity);
            // MergeValues places the pending rows ahead of the stored ones; the sort in
            // GenerateHashInternal removes that ordering again.
            var lProcessedValues = MergeValues(lDbValues, aEntity.Entities);

            return GenerateHashInternal(lProcessedValues, mHashedProperties.Count);
        }

        /// <summary>
        /// Filters stored child rows by the parent's keys and drops rows whose mExcludingProperty
        /// value is in ExcludedIds. Request overrides this with rows it loaded in bulk.
        /// </summary>
        protected virtual Values[] ExecuteQuery(StateObject aObject)
        {
            // Example: keys A=7 and B=3 with excluded ids 11 and 12 give "x.A=7 AND x.B=3" for {0}
            // and "{11,12}" for {2}.
            var lQueryStr = string.Format(mQuery, 
                GetWhereStatement(aObject.QueryKeys),
                mExcludingProperty,
                string.Join(",", aObject.ExcludedIds));

            var lResultValues = mContext.ObjectContext.CreateQuery<DbDataRecord>(lQueryStr).ToList();

            return ExtractValues(lResultValues);
        }

        private static string GetWhereStatement(List<EntityKey> aKeys)
        {
            // Values are formatted with the invariant culture, so the literal always uses a dot as
            // the decimal separator.
            var lPropertyNames = aKeys.Select(x => x.Name + "=" + x.Value.ToString(CultureInfo.InvariantCulture));
            return mAlias + string.Join(" AND x.", lPropertyNames);
        }

        private static Values[] ExtractValues(List<DbDataRecord> aValues)
        {
            // Cells are read by position, so the query must select the hashed properties in
            // mHashedProperties order.
            int lColCount = mHashedProperties.Count;
            int lRecordCount = aValues.Count;
            var lResult = new Values[lRecordCount];

            for (int iRec = 0; iRec < lRecordCount; iRec++)
            {
                var lCurrentRecordArray = new Values(lColCount);
                lResult[iRec] = lCurrentRecordArray;
                var lDbRecord = aValues[iRec];
                for (int iCol = 0; iCol < lColCount; iCol++)
                {
                    object val = lDbRecord.GetValue(iCol);

                    // A database NULL stays a null string, which GenerateHashInternal writes as
                    // just the separator.
                    if (!DBNull.Value.Equals(val))
                    {
                        lCurrentRecordArray.Value[iCol] = val.ToString();
                    }
                }
                // The key is read from column 0 only after all cells are filled.
                lCurrentRecordArray.SetKey();
            }
            return lResult;
        }

        /// <summary>
        /// The result holds the non-deleted pending rows first and the stored rows after them, and
        /// its length counts exactly those two sets.
        /// </summary>
        private static Values[] MergeValues(Values[] aDbValues, List<EntityWrapper> aEntities)
        {
            // A deleted row is left out of the stored rows by its id and is not added back here.
            aEntities = aEntities.Where(x => x.State != EntityState.Deleted).ToList();
            var lDbEntitiesCount = aDbValues.Length;
            var lResult = new Values[aEntities.Count + lDbEntitiesCount];
            var lResultIndex = 0;
            var lPropAccessorCount = mHashedProperties.Count;

            foreach (var lEntity in aEntities)
            {
                var lCurrentRow = new Values(lPropAccessorCount);
                lResult[lResultIndex] = lCurrentRow;

                for (int iCol = 0; iCol < lPropAccessorCount; iCol++)
                {
                    // Each cell is the entity property's ToString, taken through the compiled
                    // getter, which matches the ToString used on database values.
                    lCurrentRow.Value[iCol] = mPropAccessors[iCol](lEntity.Entity);
                }
                lCurrentRow.SetKey();
                lResultIndex++;
            }

            for (int i = 0; i < lDbEntitiesCount; i++)
            {
                lResult[lResultIndex] = aDbValues[i];
                lResultIndex++;
            }

            return lResult;
        }

        /// <summary>
        /// Returns null when there are no rows or when every cell is null or empty.
        /// </summary>
        private static string GenerateHashInternal(Values[] aValues, int aColNumber)
        {
            // Sorting by Key makes the byte stream independent of where each row came from and of
            // query order, as long as the keys are distinct.
            Array.Sort(aValues, mSorter);
            string lResult = null;

            using (var lMemStream = new MemoryStream())
            {
                // leaveOpen is true so the stream outlives the writer; disposing the writer
                // flushes the text before hashing.
                using (var lWriter = new StreamWriter(lMemStream, mEncoding, 1024, true))
                {
                    var lLength = aValues.Length;

                    for (int i = 0; i < lLength; i++)
                    {
                        var lArray = aValues[i].Value;
                        for (int iVal = 0; iVal < aColNumber; iVal++)
                        {
                            // Every cell, null included, is followed by one "-"; for example, a
                            // row (5, null, null, 2) writes "5---2-".
                            lWriter.Write(lArray[iVal] + mSeparator);
                        }
                    }
                }
                // Each separator is one UTF-8 byte, so a stream of only separators plus the
                // preamble is exactly rows*cols+3 bytes. With 2 rows of 4 empty cells that is 11
                // bytes, which is not greater, so no hash is made.
                if (lMemStream.Length > aValues.Length * aColNumber + mPreambleLen)
                {
                    using (MD5 hash = MD5.Create())
                    {
                        // Rewind first, because ComputeHash reads from the current position, which
                        // is at the end after writing.
                        lMemStream.Seek(0, SeekOrigin.Begin);
                        // The 16 MD5 bytes become a 32-character uppercase hex string.
                        lResult = HexStringConverter.HexToString(hash.ComputeHash(lMemStream));
                    }
                }
            }
            return lResult;
        }

        /// <summary>
        /// Appends one getter per listed property, so it runs once per closed type and only after
        /// mHashedProperties is filled.
        /// </summary>
        protected static void InitPropAccessors()
        {
            Type lType = typeof (T);

            foreach (var lProp in mHashedProperties)
            {
                mPropAccessors.Add(GetPropertyAccessor(lType, lProp));
            }
            // Example: properties A and B on type Foo give "SELECT x.A,x.B FROM RnDConnection.Foo
            // AS x WHERE {0} AND {1} NOT IN {{{2}}}"; string.Format later turns the tripled braces
            // into braces around the ids.
            mQuery = "SELECT x." + string.Join(",x.", mHashedProperties) +
                     " FROM RnDConnection." + lType.Name + " AS " + mAlias[0] +
                     " WHERE {0} AND {1} NOT IN {{{2}}}";
        }

        /// <summary>
        /// Emits a DynamicMethod equivalent to x =&gt; x.Prop.ToString(), avoiding reflection on
        /// each call. The property must be public and instance, or GetProperty returns null and the
        /// next line throws.
        /// </summary>
        protected static Func<T, string> GetPropertyAccessor(Type aType, string aProp)
        {
            PropertyInfo lPropInfo = aType.GetProperty(aProp, BindingFlags.Public | BindingFlags.Instance);
            DynamicMethod lAccessor = new DynamicMethod("dyn_" + lPropInfo.Name, typeof(string), new [] { aType }, Assembly.GetExecutingAssembly().ManifestModule);
            ILGenerator lIlGenerator = lAccessor.GetILGenerator();
            var lPropType = lPropInfo.PropertyType;

            lIlGenerator.Emit(OpCodes.Ldarg_0); // the method has 1 parameter. ldarg.0 is equivalent to ldarg 0
            lIlGenerator.Emit(OpCodes.Callvirt, lPropInfo.GetGetMethod()); // getter

            // Value types, Nullable included, are stored in a local and called through its address
            // with a constrained call; an empty Nullable then gives an empty string.
            if (!lPropType.IsClass) // is struct
            {
                lIlGenerator.DeclareLocal(lPropType); // we need a local copy in order to execute the constrained call
                lIlGenerator.Emit(OpCodes.Stloc_0); // so we store the value in a local
                lIlGenerator.Emit(OpCodes.Ldloca_S, 0); // load a managed pointer (address of)
                lIlGenerator.Emit(OpCodes.Constrained, lPropType); // constrained
            }

            // For reference types the call goes straight to the returned object, so a null
            // property value throws.
            lIlGenerator.Emit(OpCodes.Callvirt, typeof(object).GetMethod("ToString")); // .ToString()
            lIlGenerator.Emit(OpCodes.Ret); // return

            return (Func<T, string>)lAccessor.CreateDelegate(typeof (Func<T, string>));
        }

        #region Internal classes
        
        /// <summary>
        /// Work item for one parent: its pending children, plus the keys and ids the base
        /// ExecuteQuery uses to find the stored rows.
        /// </summary>
        protected class StateObject
        {
            internal Tparent ParentEntity;
            internal List<EntityWrapper> Entities;
            internal List<EntityKey> QueryKeys;
            internal List<decimal> ExcludedIds;
        }
        internal class EntityWrapper
        {
            internal T Entity;
            internal EntityState State;
        }
        #endregion
    }

    internal class EntityKey
    {
        internal string Name;
        internal decimal Value;
    }
    /// <summary>
    /// One row of hashed values as strings; Key is column 0 parsed as an int and is the only sort
    /// criterion.
    /// </summary>
    internal class Values
    {
        internal int Key;
        internal string[] Value;
        /// <summary>
        /// Used for complete rows, so the key is set at once; the size constructor leaves Key to a
        /// later SetKey call.
        /// </summary>
        internal Values(string[] v)
        {
            Value = v;
            SetKey();
        }

        internal Values(int c)
        {
            Value = new string[c];
        }

        internal void SetKey()
        {
            // Column 0 must hold integer text; a null or non-numeric first value makes int.Parse
            // throw.
            Key = int.Parse(Value[0]);
        }
    }

    internal class ValuesSorter : IComparer<Values>
    {
        public int Compare(Values x, Values y)
        {
            return x.Key.CompareTo(y.Key);
        }
    }
}
