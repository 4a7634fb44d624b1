/*
 * Names the kinds an exception can be tagged with, each with a fixed number.
 */
using System.Data.SqlClient;
using System.Net.Http;
using RALSATO.Helpers.FARAuthorizer;
using System.Web.Http;
using RnD.Common;
using RnD.BusinessLayer.Interfaces.Factory;

namespace RALSATO.Helpers
{
    public enum ExceptionType
    {
        /// <summary>
        /// Zero is the default, so an unset value reads as Undefined.
        /// </summary>
        Undefined = 0,
        UnhandledException = 100,
        HandledException = 200
    }
}
