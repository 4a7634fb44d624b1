/*
 * Json.NET contract resolver that keeps the default contracts but marks members whose names start
 * with Rndv, ChildRequests or ParentRequests as never serialized.
 */
using System;
using System.Reflection;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;

namespace RnD.Common.Attributes
{
  public class ShouldSerializeContractResolver : DefaultContractResolver
  {
    protected override JsonProperty CreateProperty(MemberInfo member, MemberSerialization memberSerialization)
    {
      JsonProperty property = base.CreateProperty(member, memberSerialization);
      //skip Id's and requests for children/parents for json serialisations
      var name = member.Name;
      // Matching is by prefix, so a member named ChildRequestsCount is hidden too; the property
      // stays in the contract but is never written.
      if (name.StartsWith(@"Rndv") || (name.StartsWith("ChildRequests")) || (name.StartsWith("ParentRequests")))
      {
        Predicate<object> falsePredicate = AlwaysFalse;
        property.ShouldSerialize = falsePredicate;
        return property;
      }

      return property;
    }

    private static bool AlwaysFalse(Object aObj)
    {
      return false;
    }
  }
}
