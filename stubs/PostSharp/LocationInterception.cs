// Stand-in for PostSharp (not served): the location interception aspect and its arguments, with
// only the members the code calls. Nothing is woven: the aspect is inert unless code calls its
// methods itself.
using System;

namespace PostSharp.Aspects
{
    /// <summary>
    /// The arguments of an intercepted property or field access.
    /// </summary>
    public class LocationInterceptionArgs
    {
        public LocationInterceptionArgs(object instance, string locationName)
        {
            Instance = instance;
            LocationName = locationName;
        }

        public object Instance { get; }

        public string LocationName { get; }
    }

    [Serializable]
    public abstract class LocationInterceptionAspect : Attribute
    {
        public virtual void OnGetValue(LocationInterceptionArgs args)
        {
        }
    }
}
