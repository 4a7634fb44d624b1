namespace RnD.Messages.Interfaces.Data;

/// <summary>
/// What a notification tells the browser to do with it.
/// </summary>
public enum NotificationType
{
    Create,
    Information,
    Success,
    Error,
    Debug,
    Custom,
    Navigate,
    ForceRefresh,
    BackendCall,
    AddContantChangeValue,
    SynchronizationProgress,
    SynchronizationFeedback
}

/// <summary>
/// A message for a user's browser: its kind and any data the browser needs.
/// </summary>
public class Notification
{
    public NotificationType NotificationType { get; set; }

    public object Data { get; set; }
}
