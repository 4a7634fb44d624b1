/*
 * Runs the same add, update and remove flow on attributes of a parameter group within a sample.
 * Here the SampleParameterGroupAttributes methods receive only the attribute object. So the
 * sample, group and group node that identify it must be written onto the attribute itself before
 * each call.
 */
using System;
using System.Linq;
using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;

namespace RALSATO.Common.Operations
{
    public class RndvScPgOperations : EntityOperations
    {
        public RnD.Model.IParameterGroup GetParameterGroup(IEventAwareObjectFactory bof, decimal entityId, decimal PG, decimal PGNODE)
        {
            return ((RnD.ICustomizationObjectFactory)bof.GetCustomizationObjectFactory).AdvancedAPI.Sample.GetSample(entityId).ParameterGroups.FirstOrDefault(x => x.ParameterGroup == PG && x.ParameterGroupNode == PGNODE);
        }
        public NewAttributeResult AddAttributeToSampleParameterGroup(IEventAwareObjectFactory uow, decimal SC, decimal PG, decimal PGNODE, NewAttribute newAttribute)
        {
            
            var newAttr = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            newAttr.Value = newAttribute.VALUE;
            // ParentId carries the sample, SecondaryParentId the group and ParentNode the group
            // node. AssignAttribute gets no other key, so these fields alone tell it where the
            // attribute belongs.
            newAttr.ParentId = SC;
            newAttr.ParentNode = PGNODE;
            newAttr.SecondaryParentId = PG;
            var newPGAttr = uow.SampleParameterGroupAttributes.AssignAttribute(newAttr);
            
            var newPGAttrForJava = new NewAttributeResult
            {
                AUSEQ = newPGAttr.Sequence.Value,
                VALUE = newPGAttr.Value,
                SHORT_DESC = newPGAttr.ShortDescription
            };

            return newPGAttrForJava;
        }
        
        public bool RemoveAttributeFromSampleParameterGroup(IEventAwareObjectFactory uow, decimal SC, decimal PG, decimal PGNODE, AttributeToRemove attribute)
        {
            // Besides matching AUSEQ, the attribute's ParentId must equal SC. With SC 100 and
            // AUSEQ 3, an entry with sequence 3 whose ParentId is 200 or null is passed over, and
            // if nothing else matches the method returns false.
            var attr = uow.SampleParameterGroupAttributes.GetAll(SC, PG, PGNODE).FirstOrDefault(a => a.Sequence != null && (a.Sequence.Value == attribute.AUSEQ && a.ParentId != null && a.ParentId.Value == SC));
            if (attr == null) return false;
            
            attr.ParentNode = PGNODE;
            uow.SampleParameterGroupAttributes.DeleteAttribute(attr);
            return true;
        }
        
        public bool UpdateSampleParameterGroupAttribute(IEventAwareObjectFactory uow, decimal SC, decimal PG, decimal PGNODE, AttributeValue attribute)
        {
            var attr = uow.SampleParameterGroupAttributes.GetAll(SC, PG, PGNODE).FirstOrDefault(a => a.Sequence != null && (a.Sequence.Value == attribute.AUSEQ && a.ParentId != null && a.ParentId.Value == SC));
            if (attr == null) return false;

            attr.Value = attribute.VALUE;
            // PGNODE is written back onto the attribute because UpdateAttribute, like
            // DeleteAttribute, takes no node argument.
            attr.ParentNode = PGNODE;
            uow.SampleParameterGroupAttributes.UpdateAttribute(attr);
            return true;
        }
    }
}
