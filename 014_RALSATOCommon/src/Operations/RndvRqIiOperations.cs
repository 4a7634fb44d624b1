/*
 * Finds info fields on a request's info cards, either by walking the full request object or
 * through the lazy RequestInfoField query. Document changes are handed to that same store.
 */
using System.Linq;
using System.Linq.Expressions;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Model;
using RnD.Model.BaseTypes;
using LorriVio.RALSATO.Common.Operations;


namespace RALSATO.Common.Operations
{
    public class RndvRqIiOperations : InfoFieldOperations
    {

        /// <summary>
        /// Walks from the request to the card, matched by ID and node, then to the field, matched
        /// by ID and field node. A null at any step propagates as the result.
        /// </summary>
        public override IInfoField GetInfoField(IEventAwareObjectFactory bof, decimal entityId, decimal IC, decimal ICNODE, decimal II, decimal IINODE, decimal? entityVersion = null)
        {
            RndvRqOperations requestOperations = new RndvRqOperations();
            IRequest request = requestOperations.GetRequest(bof, entityId);
            var infoCard = request?.InfoCards.FirstOrDefault(x => x.ID == IC && x.NodeNumber == ICNODE);
            return infoCard?.InfoFields.FirstOrDefault(x => x.ID == II && x.InfoFieldNodeNumber == IINODE);
        }
        public InfoFieldFullDTO GetInfoFieldLazy(IEventAwareObjectFactory uow, decimal entityId, decimal IC, decimal ICNODE, decimal II, decimal IINODE, decimal? entityVersion = null)
        {
            // The lazy query returns the card's fields as DTOs, and this line narrows them to one
            // by field ID and field node.
            var infoFields = uow.RequestInfoField.GetLazy(entityId, IC, ICNODE, true);
            return infoFields?.FirstOrDefault(i => i.ID == II && i.InfoFieldNodeNumber == IINODE);
        }

        public override void AssignDocuments(IEventAwareObjectFactory uow, InfoFieldFullDTO newInfoField, InfoFieldFullDTO oldInfoField)
        {
            uow.RequestInfoField.UpdateInfoFieldDocuments(newInfoField, oldInfoField);
        }
    }
}
