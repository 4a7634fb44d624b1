/*
 * Reads and writes one field through delegates compiled once at construction from emitted IL, so
 * later Get and Set calls avoid FieldInfo reflection. Both delegates take and return object: the
 * setter casts or unboxes the incoming value to the field type before storing it, and the getter
 * boxes value-type results.
 */
namespace RnD.Common.MetaData
{
    using System;
    using System.Reflection;
    using System.Reflection.Emit;

    public class FieldManager : IPropertyManager
    {
        private readonly FieldInfo mField;
        private readonly Action<object, object> mSetMe;
        private readonly Func<object, object> mGetMe;
        /// <summary>
        /// Shared object type used in the dynamic method signatures here and in PropertyManager.
        /// </summary>
        internal static Type ObjType = typeof(object);

        public FieldManager(FieldInfo field)
        {
            this.mField = field;
            this.mSetMe = this.GetSetter(this.mField);
            this.mGetMe = this.GetGetter(this.mField);
        }

        public void Set(object target, object value)
        {
            if (this.mSetMe != null)
            {
                this.mSetMe(target, value);
            }
            else
            {
                this.mField.SetValue(target, value);
            }
        }

        public object Get(object target)
        {
            return this.mGetMe(target);
        }

        public Action<object, object> GetSetter(FieldInfo fieldInfo)
        {
            // Passing true skips visibility checks, so non-public fields of the declaring type can
            // be written, and the method is attached to the field's module.
            DynamicMethod dynamicSet = new DynamicMethod(string.Empty, null, new Type[] { ObjType, ObjType }, fieldInfo.Module, true);
            ILGenerator sourceIlSet = dynamicSet.GetILGenerator();

            sourceIlSet.Emit(OpCodes.Ldarg_0);
            sourceIlSet.Emit(OpCodes.Castclass, fieldInfo.DeclaringType);
            sourceIlSet.Emit(OpCodes.Ldarg_1);
            // Value types need Unbox_Any, so passing a null value throws NullReferenceException
            // and a boxed value of another type throws InvalidCastException when the delegate
            // runs.
            if (fieldInfo.FieldType.IsValueType)
            {
                sourceIlSet.Emit(OpCodes.Unbox_Any, fieldInfo.FieldType);
            }
            else
            {
                sourceIlSet.Emit(OpCodes.Castclass, fieldInfo.FieldType);
            }

            sourceIlSet.Emit(OpCodes.Stfld, fieldInfo);
            sourceIlSet.Emit(OpCodes.Ret);

            return (Action<object, object>)dynamicSet.CreateDelegate(typeof(Action<object, object>));
        }

        public Func<object, object> GetGetter(FieldInfo fieldInfo)
        {
            DynamicMethod dynamicGet = new DynamicMethod(string.Empty, ObjType, new Type[] { ObjType }, fieldInfo.Module, true);
            ILGenerator sourceIlGet = dynamicGet.GetILGenerator();

            sourceIlGet.Emit(OpCodes.Ldarg_0);
            sourceIlGet.Emit(OpCodes.Castclass, fieldInfo.DeclaringType);
            sourceIlGet.Emit(OpCodes.Ldfld, fieldInfo);
            if (fieldInfo.FieldType.IsValueType)
            {
                sourceIlGet.Emit(OpCodes.Box, fieldInfo.FieldType);
            }

            sourceIlGet.Emit(OpCodes.Ret);

            return (Func<object, object>)dynamicGet.CreateDelegate(typeof(Func<object, object>));
        }
    }
}
