/*
 * Reads and writes one property through delegates compiled at construction from emitted IL that
 * call its get and set accessors. The target is cast to the declaring type and values are cast,
 * unboxed or boxed so that both delegates work with object. A property without a public setter is
 * written through PropertyInfo.SetValue instead.
 */
namespace RnD.Common.MetaData
{
    using System;
    using System.Reflection;
    using System.Reflection.Emit;

    public class PropertyManager : IPropertyManager
    {
        private readonly PropertyInfo mProperty;
        private readonly Type mOwnerType;
        private readonly Action<object, object> mSetMe;
        private readonly Func<object, object> mGetMe;

        public PropertyManager(PropertyInfo field, Type ownertype)
        {
            this.mProperty = field;
            mOwnerType = ownertype;
            // This runs before mOwnerType is used by GetGetter. The setter reads mProperty, so mProperty
            // must be assigned first.
            this.mSetMe = GetSetter(this.mProperty);
            this.mGetMe = this.GetGetter(this.mProperty);
        }

        public void Set(object target, object value)
        {
            if (this.mSetMe != null)
            {
                this.mSetMe(target, value);
            }
            else
            {
                this.mProperty.SetValue(target, value);
            }
        }

        public object Get(object target)
        {
            return this.mGetMe(target);
        }

        public Action<object, object> GetSetter(PropertyInfo propertyInfo)
        {
            // GetSetMethod without arguments returns only a public setter, so a private or missing
            // setter yields null here and Set falls back to reflection.
            MethodInfo setter = propertyInfo.GetSetMethod();
            if (setter == null)
            {
                return null;
            }

            // The name only labels the dynamic method, for example property Width gives
            // _SetWidth_.
            DynamicMethod sourceMethodSet = new DynamicMethod("_Set" + propertyInfo.Name + "_", typeof(void), new Type[] { FieldManager.ObjType, FieldManager.ObjType }, mProperty.DeclaringType.Module);

            ILGenerator sourceIlSet = sourceMethodSet.GetILGenerator();

            sourceIlSet.Emit(OpCodes.Ldarg_0);
            sourceIlSet.Emit(OpCodes.Castclass, propertyInfo.DeclaringType);
            sourceIlSet.Emit(OpCodes.Ldarg_1);
            // IsClass is false for structs and interfaces alike, so an interface-typed property
            // takes the Unbox_Any branch, which acts as a cast for reference types.
            sourceIlSet.Emit(propertyInfo.PropertyType.IsClass ? OpCodes.Castclass : OpCodes.Unbox_Any, propertyInfo.PropertyType);
            sourceIlSet.EmitCall(OpCodes.Callvirt, setter, null);
            sourceIlSet.Emit(OpCodes.Ret);

            return (Action<object, object>)sourceMethodSet.CreateDelegate(typeof(Action<object, object>));
        }

        public Func<object, object> GetGetter(PropertyInfo propertyInfo)
        {
            // Passing true also returns a non-public getter, unlike the setter lookup above.
            MethodInfo getter = propertyInfo.GetGetMethod(true);
            if (getter == null)
            {
                return null;
            }

            // The dynamic method is associated with the owner type passed to the constructor,
            // which gives it that type's access.
            var lDynamicMethod = new DynamicMethod("_Get" + propertyInfo.Name + "_", FieldManager.ObjType, new Type[] { FieldManager.ObjType }, this.mOwnerType);

            ILGenerator ilGen = lDynamicMethod.GetILGenerator();
            ilGen.DeclareLocal(FieldManager.ObjType);
            ilGen.Emit(OpCodes.Ldarg_0);
            ilGen.Emit(OpCodes.Castclass, propertyInfo.DeclaringType);
            ilGen.EmitCall(OpCodes.Callvirt, getter, null);
            // Non-class results are boxed so they fit the object return type.
            if (!propertyInfo.PropertyType.IsClass)
            {
                ilGen.Emit(OpCodes.Box, propertyInfo.PropertyType);
            }

            ilGen.Emit(OpCodes.Ret);

            return (Func<object, object>)lDynamicMethod.CreateDelegate(typeof(Func<object, object>));
        }
    }
}
