/*
 * Reads and writes one property value on any target object.
 */
namespace RnD.Common.MetaData
{
    public interface IPropertyManager
    {
        void Set(object target, object value);
        object Get(object target);
    }
}
