// Stand-in: the message dispatcher that pushes notifications to the users' browsers is a host
// program of the product that is not part of this code. SendTo hands each notification to the log
// instead of the dispatcher.
using System;
using LorriVio.Logger;
using RnD.Messages.Interfaces.Data;

namespace RnD.Messages.Client;

/// <summary>
/// Sends notifications to a user's browser through the message dispatcher.
/// </summary>
public class NotificationClient
{
    private static readonly ILog sLogger = LogManager.GetLogger(typeof(NotificationClient));

    /// <summary>
    /// Sends aNotification to the browser aBrowserGuid of aUserName on the database connection
    /// aConnectionName; an empty user name or browser addresses every user or browser there.
    /// </summary>
    public void SendTo(Notification aNotification, string aConnectionName, string aUserName, Guid? aBrowserGuid)
    {
        if (aNotification == null) throw new ArgumentNullException(nameof(aNotification));
        sLogger.InfoFormat("Notification {0} for user '{1}', browser {2} on '{3}': {4}",
                           aNotification.NotificationType, aUserName, aBrowserGuid, aConnectionName, aNotification.Data);
    }
}
