/*
 * Posts a history record as JSON to a local audit web service. The request runs under an
 * impersonation of the current Windows identity, which is undone once the call ends, whether it
 * succeeds or fails.
 */
namespace RnD.Common
{
    using System;
    using System.Linq;
    using System.Net;
    using System.Security.Principal;
    using System.Text;

    using Newtonsoft.Json;

    using RnD.Common.History;
    using RnD.Common.Exceptions;

    public class AuditManager
    {
        public const bool UseAuditMicroService = false;

        public void SendAuditToService(HistoryDetails aHistoryDetails)
        {
            // Nothing is sent when no entities changed, so the caller's TimeStamp stays as it was.
            if (!aHistoryDetails.ChangedEntities.Any())
            {
                return;
            }

            // Overwrites the caller's timestamp before serializing, so the sent record carries the
            // send time.
            aHistoryDetails.TimeStamp = DateTimeOffset.Now;

            // Impersonate
            var lImpersonateContext = WindowsIdentity.GetCurrent().Impersonate();
            string url = "http://localhost/AuditLoggingServices/api/AuditLogging";

            try
            {
                using (var client = new WebClient())
                {
                    client.UseDefaultCredentials = true;
                    client.Encoding = Encoding.UTF8;
                    client.Headers.Add(HttpRequestHeader.ContentType, "application/json; charset=utf-8");
                    client.UploadString(url, JsonConvert.SerializeObject(aHistoryDetails));
                }
            }
            catch (Exception ex)
            {
                // Any failure surfaces as a BusinessException carrying only the original message
                // text.
                throw new BusinessException("Save Audit Failed: " + ex.Message);
            }
            finally
            {
                // Undo impersonation even if impersonation is failed!
                lImpersonateContext.Undo();
            }
        }
    }
}
