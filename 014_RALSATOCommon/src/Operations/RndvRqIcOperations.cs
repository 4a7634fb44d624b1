/*
 * Reads and edits the attributes attached to one info card of a request. GetInfoCard loads the
 * whole request through RndvRqOperations and picks one card from it. The attribute methods work
 * directly on the RequestInfoCardAttributes store of the supplied factory. Adding an attribute
 * returns its sequence as AUSEQ, and callers pass that value back to update or remove it. Update
 * and remove return false when no attribute matches.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Model;
using RnD.Model.BaseTypes;
using LorriVio.RALSATO.Common.Operations;
using RALSATO.Common.Models;


namespace RALSATO.Common.Operations
{
    public class RndvRqIcOperations : EntityOperations
    {
      

        /// <summary>
        /// A card is identified by ID and node number together, so with cards of ID 5 at nodes 1000
        /// and 2000, IC=5 and ICNODE=2000 returns only the second. A missing request or card gives
        /// null.
        /// </summary>
        public IInfoCard GetInfoCard(IEventAwareObjectFactory bof, decimal entityId, decimal IC, decimal ICNODE)
        {
            RndvRqOperations requestOperations = new RndvRqOperations();
            IRequest request = requestOperations.GetRequest(bof, entityId);
            return request?.InfoCards.FirstOrDefault(x => x.ID == IC && x.NodeNumber == ICNODE);




        }



        public NewAttributeResult AddAttributeToRequest(IEventAwareObjectFactory uow, decimal RQ, decimal IC, decimal ICNODE, NewAttribute newAttribute)
        {
            // The header found by short description is tied to the request as parent, the card as
            // secondary parent and the card node as parent node.
            var header = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            header.Value = newAttribute.VALUE;
            header.ParentId = RQ;
            header.ParentNode = ICNODE;
            header.SecondaryParentId = IC;
            var attachedAtt = uow.RequestInfoCardAttributes.AssignAttribute(header);
            NewAttributeResult returnObj = new NewAttributeResult()
            {
                AUSEQ = attachedAtt.Sequence.Value,
                VALUE = attachedAtt.Value,
                SHORT_DESC = attachedAtt.ShortDescription
            };
            return returnObj;
        }
        public bool UpdateRequestAttribute(IEventAwareObjectFactory uow, decimal RQ, decimal IC, decimal ICNODE, AttributeValue attribute)
        {
            // Only an attribute whose sequence equals AUSEQ and whose parent equals RQ qualifies,
            // and one with a null sequence or parent never matches.
            var att = uow.RequestInfoCardAttributes.GetAll(RQ, IC, ICNODE).FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ && a.ParentId.HasValue && a.ParentId.Value == RQ);
            if (att == null)
            {
                return false;
            }


            att.Value = attribute.VALUE;
            att.ParentNode = ICNODE;
            uow.RequestInfoCardAttributes.UpdateAttribute(att);
            
            return true;
        }
        public bool RemoveRequestAttribute(IEventAwareObjectFactory uow, decimal RQ, decimal IC, decimal ICNODE, AttributeToRemove attribute)
        {
            var att = uow.RequestInfoCardAttributes.GetAll(RQ, IC, ICNODE).FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ && a.ParentId.HasValue && a.ParentId.Value == RQ);
            if (att == null)
            {
                return false;
            }
            att.ParentNode = ICNODE;
            uow.RequestInfoCardAttributes.DeleteAttribute(att);
            return true;
        }

    }
}
