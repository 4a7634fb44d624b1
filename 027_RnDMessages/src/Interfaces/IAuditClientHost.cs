using System.ServiceModel;
using RnD.Messages.Interfaces.Data;

namespace RnD.Messages.Interfaces;

/// <summary>
/// The endpoint a client registers with the audit service, which calls it with each audit event.
/// </summary>
[ServiceContract(Namespace = "RnD.Messages")]
public interface IAuditClientHost
{
    [OperationContract(IsOneWay = true)]
    void LogAuditData(AuditEventData aEventData);
}
