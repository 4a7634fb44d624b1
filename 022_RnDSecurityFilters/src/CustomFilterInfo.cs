/*
 * Wraps a filter together with its scope so that filters can be sorted. Filters implementing
 * IBaseAttribute come first, in ascending Position order. All other filters compare equal to each
 * other and sort after them.
 */
using System;
using System.Web;
using System.Web.Http.Filters;

namespace RnD.Security.Filters
{
    public class CustomFilterInfo : IComparable
    {
        public IFilter Instance { get; set; }
        public FilterScope Scope { get; set; }

        public CustomFilterInfo(IFilter instance, FilterScope scope)
        {
            Instance = instance;
            Scope = scope;
        }

        /// <summary>
        /// For example, filters with Position 2 and 1 plus one plain filter sort as 1, 2, then the
        /// plain one. Any argument that is not a CustomFilterInfo throws.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (obj is CustomFilterInfo)
            {
                var otherInfo = (CustomFilterInfo)obj;
                if (otherInfo.Instance is IBaseAttribute)
                {
                    var otherAttribute = (IBaseAttribute)otherInfo.Instance;
                    if (!(this.Instance is IBaseAttribute))
                    {
                        return 1;
                    }
                    return (this.Instance as IBaseAttribute).Position.CompareTo(otherAttribute.Position);
                }
                else
                {
                    return this.Instance is IBaseAttribute ? -1 : 0;
                }
            }
            else
            {
                throw new System.ArgumentException("Object is of wrong type");
            }
        }

        /// <summary>
        /// Unwraps back into the Web API FilterInfo once sorting is done.
        /// </summary>
        public FilterInfo ConvertToFilterInfo()
        {
            return new FilterInfo(Instance, Scope);
        }
    }
}
