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

        public int CompareTo(object obj)
        {
            if (obj is CustomFilterInfo)
            {
                var obj1 = (CustomFilterInfo)obj;
                if (obj1.Instance is IBaseAttribute)
                {
                    var objToComp = (IBaseAttribute)obj1.Instance;
                    if (!(this.Instance is IBaseAttribute))
                    {
                        return 1;
                    }
                    return (this.Instance as IBaseAttribute).Position.CompareTo(objToComp.Position);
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

        public FilterInfo ConvertToFilterInfo()
        {
            return new FilterInfo(Instance, Scope);
        }
    }
}
