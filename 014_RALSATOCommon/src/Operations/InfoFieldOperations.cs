/*
 * Abstract base that extends EntityOperations: subclasses must supply fetching one info field by
 * entity and key values, and assigning documents given the new and old info field.
 */
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common.Model;
using RnD.Model;

namespace RALSATO.Common.Operations
{
    public abstract class InfoFieldOperations : EntityOperations
    {
        /// <summary>
        /// entityVersion is optional and is null when omitted.
        /// </summary>
        public abstract IInfoField GetInfoField(IEventAwareObjectFactory bof, decimal entityId, decimal IC, decimal ICNODE, decimal II, decimal IINODE, decimal? entityVersion = null);
        public abstract void AssignDocuments(IEventAwareObjectFactory uow, InfoFieldFullDTO newInfoField, InfoFieldFullDTO oldInfoField);
    }
}
