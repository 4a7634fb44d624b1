/*
 * Reads and edits the attributes attached to one info card of a sample. It follows the request
 * version, but reads the sample through the advanced API and writes through
 * SampleInfoCardAttributes. Adding an attribute returns the new sequence as AUSEQ. Update and
 * remove use that value to find the attribute and return false when nothing matches.
 */
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.Model.BaseTypes;
using System;
using System.Linq;

using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Model;



namespace RALSATO.Common.Operations
{
    public class RndvScIcOperations : EntityOperations
    {
       
        public IInfoCard GetInfoCard(IEventAwareObjectFactory bof, decimal entityId, decimal IC, decimal ICNODE)
        {
            // The factory's customization object must implement RnD.ICustomizationObjectFactory,
            // or the cast throws InvalidCastException.
            var api = ((RnD.ICustomizationObjectFactory)bof.GetCustomizationObjectFactory).AdvancedAPI;
            var sampleItem = api.Sample.GetSample(entityId);
            // A null sample, or no card matching both ID and node, yields null.
            return sampleItem?.InfoCards.FirstOrDefault(x => x.ID == IC && x.NodeNumber == ICNODE);
        }



        public NewAttributeResult AddAttributeToSampleInfoCard(IEventAwareObjectFactory uow, decimal SC, decimal IC, decimal IcNode,NewAttribute newAttribute)
        {
            var header = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            header.Value = newAttribute.VALUE;
            // The sample is the parent, the card the secondary parent and the card node the parent
            // node, and the stored sequence is read back as AUSEQ.
            header.ParentId = SC;
            header.ParentNode = IcNode;
            header.SecondaryParentId = IC;
            var attachedAtt = uow.SampleInfoCardAttributes.AssignAttribute(header);
            NewAttributeResult returnObj = new NewAttributeResult()
            {
                AUSEQ = attachedAtt.Sequence.Value,
                VALUE = attachedAtt.Value,
                SHORT_DESC = attachedAtt.ShortDescription
            };
            return returnObj;
        }
        public bool UpdateSampleInfoCardAttribute(IEventAwareObjectFactory uow, decimal SC, decimal IC, decimal IcNode, AttributeValue attribute)
        {
            // The match is on sequence and on a parent equal to SC, and an attribute with a null
            // sequence or parent never matches.
            var att = uow.SampleInfoCardAttributes.GetAll(SC, IC, IcNode).FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ && a.ParentId.HasValue && a.ParentId.Value == SC);
            if (att == null)
            {
                return false;
            }

            att.Value = attribute.VALUE;
            att.ParentNode = IcNode;
            uow.SampleInfoCardAttributes.UpdateAttribute(att);
            return true;
        }
        public bool RemoveSampleInfoCardAttribute(IEventAwareObjectFactory uow, decimal SC, decimal IC, decimal IcNode, AttributeToRemove attribute)
        {
            var att = uow.SampleInfoCardAttributes.GetAll(SC, IC, IcNode).FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ && a.ParentId.HasValue && a.ParentId.Value == SC);
            if (att == null)
            {
                return false;
            }
            // ParentNode is set from IcNode before the attribute is passed to DeleteAttribute.
            att.ParentNode = IcNode;
            uow.SampleInfoCardAttributes.DeleteAttribute(att);
            return true;
        }



    }


}
