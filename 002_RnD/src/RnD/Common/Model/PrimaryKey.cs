/*
 * Name and value key pair, with an equality comparer that matches keys on Name and Value and
 * hashes them by XOR.
 */
using System.Collections.Generic;

namespace RnD.Common.Model
{
    public class PrimaryKey : IPrimaryKey
    {
        public string Name { get; set; }
        
        public object Value { get; set; }

        public PrimaryKey(){}

        public PrimaryKey(string aKey, object aValue)
        {
            this.Name = aKey;
            this.Value = aValue;
        }
    }

    public class PrimaryKeyComparer : IEqualityComparer<PrimaryKey>
    {
        public bool Equals(PrimaryKey x, PrimaryKey y)
        {
            if (ReferenceEquals(x, y)) return true;
            if (x == null || y == null) return false;

            // Name and Value of x must be non-null here, and identical references, including two
            // nulls, already returned true above.
            return x.Name.Equals(y.Name) && x.Value.Equals(y.Value);
        }

        public int GetHashCode(PrimaryKey primaryKey)
        {
            if (primaryKey == null)
            {
                return 0;
            }

            int hashProductName = primaryKey.Name == null ? 0 : primaryKey.Name.GetHashCode();
            int hashProductCode = primaryKey.Value.GetHashCode();
            // XOR of the two hash codes, so a name hash of 5 and a value hash of 3 give 6.
            return hashProductName ^ hashProductCode;
        }
    }
}
