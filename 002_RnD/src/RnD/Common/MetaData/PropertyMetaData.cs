namespace RnD.Common.MetaData
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using System.Reflection;
    using System.Reflection.Emit;

    /// <summary>
    /// Property information
    /// </summary>
    public class PropertyMetaData
    {
        /// <summary>
        /// Holds the internal property name
        /// </summary>
        private readonly string mPropertyName = String.Empty;

        /// <summary>
        /// Holds type based information on the property
        /// </summary>
        private readonly PropertyInfo mProperty = null;

        /// <summary>
        /// Holds type based information on the field
        /// </summary>
        private readonly FieldInfo mField = null;

        /// <summary>
        /// Property Value based management
        /// </summary>
        private readonly IPropertyManager mPropManager = null;

        /// <summary>
        /// Used to create enumerateables
        /// </summary>
        private readonly Func<object> mCreatorFunction = null;

        /// <summary>
        /// The type of the instance that owns the property
        /// </summary>
        private readonly Type mOwnerType;

        /// <summary>
        /// Holds the type of the field
        /// </summary>
        private readonly Type mType = null;

        /// <summary>
        /// Holds the first generic type argument of the field's type
        /// </summary>
        private readonly Type mGenericType = null;

        /// <summary>
        /// Return the enumeratable type
        /// </summary>
        private readonly Type mEnumerableType;

        /// <summary>
        /// An accessor for the property name
        /// </summary>
        /// <returns>The property name</returns>
        public string PropertyName { get => this.mPropertyName; }

        /// <summary>
        /// An accessor for the type of the field
        /// </summary>
        /// <returns>The type of the field</returns>
        public Type Type { get => this.mType; }

        /// <summary>
        /// An accessor for the generic type of a collection field
        /// </summary>
        /// <returns>The generic type of the collection</returns>
        public Type GenericType { get => this.mGenericType; }

        /// <summary>
        /// Return the original name of the property if defined 
        /// </summary>
        public string OriginalName
        {
            get
            {
                if (this.mProperty != null)
                {
                    return this.mProperty.Name;
                }
                else if (this.mField != null)
                {
                    return this.mField.Name;
                }
                return String.Empty;
            }
        }

        /// <summary>
        /// Holds a collection of attributes about this field
        /// </summary>
        public readonly List<Attribute> Attributes = new List<Attribute>();

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyMetaData"/> class.
        /// </summary>
        /// <param name="item">The property information instance for this property</param>
        /// <param name="ownertype">The type of instance that owns the property </param>
        public PropertyMetaData(PropertyInfo item, Type ownertype)
        {
            this.mProperty = item;
            this.mPropertyName = this.mProperty.Name;
            mType = mProperty.PropertyType;
            mOwnerType = ownertype;
            // GenericTypeArguments is never null; it is empty for non-generic types, and then
            // FirstOrDefault gives null.
            if (mProperty.PropertyType.GenericTypeArguments != null)
            {
                this.mGenericType = this.mProperty.PropertyType.GenericTypeArguments.FirstOrDefault();
                if (this.mGenericType != null)
                {
                    // A List of the first type argument is built for any generic property, for
                    // example Dictionary<string,int> gives List<string>, not only for collections.
                    mEnumerableType = typeof(List<>).MakeGenericType(mGenericType);
                    // Build the creator used by CreateInstance.
                    this.mCreatorFunction = this.GetConstructor();
                }
            }

            this.mPropManager = new PropertyManager(item, mOwnerType);
            this.Attributes.AddRange(item.GetCustomAttributes());
        }

        public PropertyMetaData(FieldInfo item)
        {
            this.mField = item;
            this.mPropertyName = this.mField.Name;
            this.mType = this.mField.FieldType;
            // Field metadata records GenericType and, for generic types, mEnumerableType and
            // mCreatorFunction.
            if (mField.FieldType.GenericTypeArguments != null)
            {
                this.mGenericType = this.mField.FieldType.GenericTypeArguments.FirstOrDefault();
                if (this.mGenericType != null)
                {
                    mEnumerableType = typeof(List<>).MakeGenericType(mGenericType);
                    this.mCreatorFunction = this.GetConstructor();
                }
            }

            this.mPropManager = new FieldManager(item);
            this.Attributes.AddRange(item.GetCustomAttributes());
        }

        /// <summary>
        /// Sets the value of the property
        /// </summary>
        /// <param name="Target">The instance to set the property on</param>
        /// <param name="Value">The value to set</param>
        public void SetValue(object Target, object Value)
        {
            this.mPropManager.Set(Target, Value);
        }

        /// <summary>
        /// Gets the currently stored value
        /// </summary>
        /// <param name="Target">The target instance to get the value from</param>
        /// <returns>The value of the property</returns>
        public object GetValue(object Target)
        {
            return this.mPropManager.Get(Target);
        }

        /// <summary>
        /// Throws NullReferenceException when no creator was built: non-generic types.
        /// </summary>
        public IList CreateInstance()
        {
            return (IList)this.mCreatorFunction();
        }

        /// <summary>
        /// Set up a dynamic constructor call to avoid errors from instance.GetType().Assembly.CreateInstance(instance.GetType().FullName)
        /// </summary>
        /// <returns>Returns a callable method</returns>
        private Func<object> GetConstructor()
        {
            ConstructorInfo lCtorInfo = mEnumerableType.GetConstructor(BindingFlags.Public | BindingFlags.Instance, null, new Type[] { }, null);
            if (lCtorInfo == null)
            {
                return null;
            }

            // Hosted on the list type with visibility checks skipped, so the empty constructor can
            // be called directly.
            DynamicMethod lMethod = new DynamicMethod("MyCreate", typeof(object), null, mEnumerableType, true);
            ILGenerator ilFunc = lMethod.GetILGenerator();
            ilFunc.Emit(OpCodes.Newobj, lCtorInfo);
            ilFunc.Emit(OpCodes.Ret);
            return (Func<object>)lMethod.CreateDelegate(typeof(Func<object>));
        }
    }
}
