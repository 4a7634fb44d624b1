// Stand-in for the registration: the audit service that reports sign-ins and sign-outs is a host
// program of the product that is not part of this code, so RegisterClient finds no service and
// returns false.
using System;
using LorriVio.Logger;

namespace RnD.Messages.Client;

/// <summary>
/// Registers a client's IAuditClientHost endpoint with the audit service.
/// </summary>
public static class AuditServiceClient
{
    private static readonly ILog sLogger = LogManager.GetLogger(typeof(AuditServiceClient));

    /// <summary>
    /// An address under aBaseAddress that no other client uses, for the IAuditClientHost endpoint.
    /// </summary>
    public static Uri GetUniqueUri(Uri aBaseAddress)
    {
        if (aBaseAddress == null) throw new ArgumentNullException(nameof(aBaseAddress));
        var lBase = aBaseAddress.AbsoluteUri.EndsWith("/") ? aBaseAddress : new Uri(aBaseAddress.AbsoluteUri + "/");
        return new Uri(lBase, "AuditClient/" + Guid.NewGuid().ToString("N"));
    }

    /// <summary>
    /// Registers aClientName's endpoint aUri; true when the audit service accepted it.
    /// </summary>
    public static bool RegisterClient(string aClientName, string aUri)
    {
        sLogger.WarnFormat("No audit service is available; client '{0}' at {1} is not registered.", aClientName, aUri);
        return false;
    }
}
