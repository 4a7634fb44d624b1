using System;
using PostSharp.Aspects;

namespace RnD.Security.Attributes
{
    /// <summary>
    /// Names the permissions under which the marked member may be called ("UNAUTHORIZED": also
    /// without an authorized user). Nothing is woven (PostSharp is a stand-in), so the aspect is
    /// inert and keeps the names only.
    /// </summary>
    [Serializable]
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Constructor)]
    public class AllowedPermissionsAttribute : OnMethodBoundaryAspect
    {
        public AllowedPermissionsAttribute(params string[] aPermissions)
        {
            Permissions = aPermissions;
        }

        public string[] Permissions { get; }
    }
}
