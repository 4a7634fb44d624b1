/*
 * Expands the first %name% token in a path: userprofile, windir and system, in any case, become
 * special folders, and any other name is read as an environment variable with that exact name.
 * Every copy of that same token is replaced, but other tokens stay, so "%A%\%B%" only expands A.
 * An undefined variable yields null, which makes Replace drop the token, and a null path throws.
 */
using System;

namespace RnD.Common.Utilities
{
    public static class PathResolver
    {
        public static string ResolveEnvironmentVariables(string aPath)
        {
            var vResult = aPath;
            var vPos = vResult.IndexOf("%", StringComparison.InvariantCulture);
            if (vPos > -1 && vPos < vResult.Length)
            {
                var vPos2 = vResult.IndexOf("%", vPos + 1, StringComparison.InvariantCulture);
                if (vPos2 > -1)
                {
                    var vVariable = vResult.Substring(vPos + 1, vPos2 - vPos - 1);
                    var vReplacement = "";
                    switch (vVariable.ToLower())
                    {
                        case "userprofile":
                            vReplacement = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
                            break;
                        case "windir":
                            vReplacement = Environment.GetFolderPath(Environment.SpecialFolder.Windows);
                            break;
                        case "system":
                            vReplacement = Environment.GetFolderPath(Environment.SpecialFolder.System);
                            break;
                        default:
                            vReplacement = Environment.GetEnvironmentVariable(vVariable);
                            break;
                    }
                    vResult = vResult.Replace("%" + vVariable + "%", vReplacement);
                }
            }  
            return vResult;
        }
    }
}
