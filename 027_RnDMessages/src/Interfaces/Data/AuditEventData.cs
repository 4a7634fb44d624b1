using RnD.Common.Enums;

namespace RnD.Messages.Interfaces.Data;

/// <summary>
/// The audit events the audit service reports. The values are those of the matching EventType
/// members, since the event manager casts one to the other.
/// </summary>
public enum AUDIT_EVENT_TYPES
{
    SignIn = EventType.SignIn,
    SignOut = EventType.SignOut
}

/// <summary>
/// One browser connection's sign-in or sign-out.
/// </summary>
public class AuditEventMessage
{
    public string DatabaseConnectionName { get; set; }

    public string Username { get; set; }

    public string Platform { get; set; }

    public System.Guid BrowserGuid { get; set; }

    public string SignalRConnectionId { get; set; }
}

/// <summary>
/// An audit event as the audit service hands it to its registered clients.
/// </summary>
public class AuditEventData
{
    public AUDIT_EVENT_TYPES EventType { get; set; }

    public AuditEventMessage EventMessage { get; set; }
}
