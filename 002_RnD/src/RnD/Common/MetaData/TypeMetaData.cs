namespace RnD.Common.MetaData
{
    using System;
    using System.Collections;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.Linq;
    using System.Reflection;
    using System.Reflection.Emit;

    /// <summary>
    /// Metadata about a type.
    /// </summary>
    public class TypeMetaData
    {
        /// <summary>
        /// Holds a collection of properties
        /// </summary>
        private readonly ConcurrentBag<PropertyMetaData> mProperties = new ConcurrentBag<PropertyMetaData>();

        /// <summary>
        /// Holds an indexed collection of properties keyed by name
        /// </summary>
        private readonly ConcurrentDictionary<string, PropertyMetaData> mPropertyDictionary = new ConcurrentDictionary<string, PropertyMetaData>();

        /// <summary>
        /// Internal cache of the reflected constructor
        /// </summary>
        private Func<object> mCreationFunction;

        /// <summary>
        /// The name of the type
        /// </summary>
        public string Name;

        /// <summary>
        /// The raw type of the Item
        /// </summary>
        public Type Type;

        /// <summary>
        /// The temp compiled name suitable for displaying purposes
        /// </summary>
        public string TypeName;

        public TypeMetaData()
        {
        }

        public TypeMetaData(Type aType)
        {
            this.Type = aType;
            this.TypeName = aType.Name;
            this.Name = aType.Name;
        }

        public Type GenericType
        {
            get
            {
                // Throws InvalidOperationException when Type is not generic.
                return Type.GetGenericTypeDefinition();
            }
        }

        /// <summary>
        /// A boolean value determining if the current instance is a member of the IEnumerable family
        /// </summary>
        public bool IsEnumareable
        {
            get
            {
                // Generic types only, so arrays and non-generic collections count as not
                // enumerable. Note that string is not generic, so it is excluded.
                return Type.GetInterface(nameof(IEnumerable)) != null && Type.IsGenericType;
            }
        }

        private Func<object> CreationFunction
        {
            get
            {
                // Not synchronised: two threads may both build the delegate. That is harmless,
                // because either result works the same.
                if (mCreationFunction == null)
                {
                    mCreationFunction = GetConstructor();
                }

                return mCreationFunction;
            }
        }

        public List<PropertyMetaData> Properties
        {
            get
            {
                // Two threads seeing an empty bag at once can both populate it, which duplicates
                // entries in the bag. The dictionary keeps its first entry through TryAdd.
                if (!this.mProperties.Any())
                {
                    PopulateProperties();
                }

                // Returns a snapshot copy, so callers cannot change the cache. ConcurrentBag gives
                // no ordering.
                return mProperties.ToList();
            }
        }

        public Dictionary<string, PropertyMetaData> PropertyDictionary
        {
            get
            {
                if (!this.mPropertyDictionary.Any())
                {
                    PopulateProperties();
                }

                // A new dictionary is copied on every call, and GetPropertyMetaData pays this cost
                // per lookup.
                return mPropertyDictionary.ToDictionary(x => x.Key, u => u.Value);
            }
        }

        private void PopulateProperties()
        {
            // Read-only properties are left out, and properties here include non-public ones.
            // Fields below are public only.
            List<PropertyInfo> lProps = Type.GetProperties(BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public).Where(i => i.CanWrite).ToList();
            List<FieldInfo> lFields = Type.GetFields(BindingFlags.Instance | BindingFlags.Public).ToList();

            foreach (PropertyInfo item in lProps)
            {
                PropertyMetaData mPMD = new PropertyMetaData(item, this.Type);
                this.mProperties.Add(mPMD);
                // When a field shares a property's name, the property wins in the dictionary, but
                // both stay in the list.
                this.mPropertyDictionary.TryAdd(mPMD.PropertyName, mPMD);
            }

            foreach (FieldInfo item in lFields)
            {
                PropertyMetaData mPMD = new PropertyMetaData(item);
                this.mProperties.Add(mPMD);
                this.mPropertyDictionary.TryAdd(mPMD.PropertyName, mPMD);
            }
        }

        /// <summary>
        /// Set up a dynamic constructor call to avoid errors from instance.GetType().Assembly.CreateInstance(instance.GetType().FullName)
        /// </summary>
        /// <returns>Returns a callable method</returns>
        private Func<object> GetConstructor()
        {
            // Only a public parameterless constructor is used. Otherwise Create throws
            // NullReferenceException, because the creator is null.
            ConstructorInfo lCtorInfo = Type.GetConstructor(BindingFlags.Public | BindingFlags.Instance, null, new Type[] { }, null);
            if (lCtorInfo == null)
            {
                return null;
            }

            DynamicMethod lMethod = new DynamicMethod("MyCreate", FieldManager.ObjType, null, Type, true);
            ILGenerator ilFunc = lMethod.GetILGenerator();
            ilFunc.Emit(OpCodes.Newobj, lCtorInfo);
            ilFunc.Emit(OpCodes.Ret);
            return (Func<object>)lMethod.CreateDelegate(typeof(Func<object>));
        }

        /// <summary>
        /// Try to retrieve the metadata about a specific property
        /// </summary>
        /// <param name="aKey">The property name</param>
        /// <returns>A property metadata if successful</returns>
        public PropertyMetaData GetPropertyMetaData(string aKey)
        {
            if (PropertyDictionary.TryGetValue(aKey, out PropertyMetaData lVal))
            {
                return lVal;
            }

            return null;
        }

        /// <summary>
        /// Create an instance of the generic class.
        /// </summary>
        /// <returns>Blank instance of the generic type</returns>
        public object Create()
        {
            return CreationFunction();
        }

        public override string ToString()
        {
            return "{" + Name + ", " + this.Type.Name + "}";
        }

        public static bool IsNullable(Type aType)
        {
            return aType.IsGenericType && aType.GetGenericTypeDefinition() == typeof(Nullable<>);
        }

        public static Dictionary<string, PropertyInfo> GetPropertiesInfo(Type aType, BindingFlags flags)
        {
            Dictionary<string, PropertyInfo> toReturn = new Dictionary<string, PropertyInfo>();
            foreach (var lProperty in aType.GetProperties(flags))
            {
                var lCurrentType = lProperty.PropertyType;
                // Keeps only scalar-like members: value types, string and Nullable<T>. Nullable<T>
                // is already a value type.
                var isValidType = lCurrentType.IsValueType || lCurrentType == typeof(string) || IsNullable(lCurrentType);
                if (isValidType)
                {
                    // Add throws on duplicate names, for example when a derived type hides a
                    // property with new.
                    toReturn.Add(lProperty.Name, lProperty);
                }
            }

            return toReturn;
        }
    }
}
