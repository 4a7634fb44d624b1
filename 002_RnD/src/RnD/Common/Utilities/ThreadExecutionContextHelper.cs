/*
 * Keeps values by key in both the current HTTP request's Items and the logical call context, which
 * flows across async calls and also exists outside requests. Reads prefer the request value and
 * fall back to the call context.
 */
using System;
using System.Runtime.Remoting.Messaging;
using System.Security.Principal;
using System.Web;
using Microsoft.Win32.SafeHandles;

namespace RnD.Common.Utilities
{
    public static class ThreadExecutionContextHelper {
        public static Object TryGetContextValue(String key) {
            Object vVal = null;
            var vCurrent = HttpContext.Current;
            if (vCurrent != null)
                vVal = vCurrent.Items[key];
            if (vVal == null)
                vVal = CallContext.LogicalGetData(key);
            return vVal;
        }

        public static void TryStoreContextValue(String key, Decimal val) {
            var vCurrent = HttpContext.Current;
            if (vCurrent != null)
                vCurrent.Items[key] = val;
            CallContext.LogicalSetData(key, val);
        }

        /// <summary>
        /// A null token runs the function directly under the current identity; otherwise it runs
        /// under the token's Windows identity.
        /// </summary>
        public static T TryRunImpersonated<T>(SafeAccessTokenHandle aIdentityToken, Func<T> aFn) {
            if (aIdentityToken == null)
                return aFn();

            return WindowsIdentity.RunImpersonated(aIdentityToken, aFn);
        }
    }
}
