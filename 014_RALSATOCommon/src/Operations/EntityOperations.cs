/*
 * Copies the changed values of an OData Delta onto an entity using reflection. The changed
 * property names and values are read from the Delta. Each argument property is then mapped to an
 * entity property through the Name on its CustomizationPropertyAttribute, and that property is set
 * only if it exists and is writable. When the entity type argument is IParameter, IMethod or
 * IMethodCell, a change to both VALUE_F and VALUE_S is also passed through SaveValue.
 */
using RALSATO.Common.Attributes;
using CustomizationPropertyAttribute = RALSATO.Common.Attributes.CustomizationPropertyAttribute;
using Microsoft.AspNet.OData;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.Model;
using RnD.Model.BaseTypes;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace RALSATO.Common.Operations
{
    public class EntityOperations
    {
        public void Update<TArgument, TEntity>(IEventAwareObjectFactory bof, TEntity customizationEntity, Delta<TArgument> arguments) where TArgument : class
        {
            Dictionary<string, object> changedProperties = GetChangedProperties<TArgument>(arguments);
            SetChangedProperties<TArgument, TEntity>(changedProperties, customizationEntity);
        }

        private Dictionary<string, object> GetChangedProperties<T>(Delta<T> arguments) where T : class
        {
            // The return value of TryGetPropertyValue is ignored. Each changed name maps to
            // whatever value the Delta reports for it.
            Dictionary<string, object> dic = arguments.GetChangedPropertyNames().ToDictionary(x => x, x => { arguments.TryGetPropertyValue(x, out var value); return value; });
            return dic;
        }

        private void SetChangedProperties<TArgument, TType>(Dictionary<string, object> changedProperties, TType entity)
        {
            foreach (var item in changedProperties)
            {
                // Every changed argument property needs this attribute. Without it, name is null
                // and Type.GetProperty(null) throws ArgumentNullException.
                CustomizationPropertyAttribute customizationPropertyAttribute = typeof(TArgument).GetProperty(item.Key)?.GetCustomAttribute<CustomizationPropertyAttribute>();
                string name = customizationPropertyAttribute?.Name;

                PropertyInfo property = entity.GetType().GetProperty(name);
                // A name with no matching writable property on the entity's runtime type is
                // skipped without error.
                if (property != null && property.CanWrite)
                {
                    property.SetValue(entity, item.Value);
                }

            }

            // This compares the generic type argument, not the runtime type, so it matches only
            // when the caller passes the interface itself as TType. The keys are argument property
            // names from the Delta, not attribute names.
            if (typeof(TType) == typeof(IParameter) || typeof(TType) == typeof(IMethod) || typeof(TType) == typeof(IMethodCell))
            {
                if (changedProperties.Any(x => x.Key == "VALUE_F"))
                {
                    // Both values must be in the Delta. For example, VALUE_F=2.5 with VALUE_S="x"
                    // calls SaveValue(2.5, "x", "", "", false), while a change to VALUE_F alone
                    // makes no SaveValue call.
                    if (changedProperties.Any(x => x.Key == "VALUE_S"))
                    {
                        double value_f = Convert.ToDouble(changedProperties["VALUE_F"]);
                        string value_s = changedProperties["VALUE_S"]?.ToString();
                        ((ISupportsValueSaving)entity).SaveValue(value_f, value_s, "", "", false);
                    }
                }
            }
           
        }
    }
}
