/*
 * Holds nullable user and user-profile identifiers; the derived class adds an access-type string,
 * so both shapes share the two ids.
 */
using RnD.Model;
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class AccessRightArgumentsBase
    {
        public decimal? USER_ID { get; set; }

        public decimal? USER_PROFILE_ID { get; set; }
    }

    public class AccessRightArguments : AccessRightArgumentsBase
    {
        public string ACCESS_TYPE { get; set; }
    }
}
