/*
 * Reads and edits attributes on one parameter of a sample, identified by the sample id plus group,
 * group node, parameter and parameter node numbers. GetParameter walks the sample's groups and
 * parameters through the advanced API. The add, update and remove methods go through
 * SampleParameterAttributes and pass it the full five-part key on every call. Update and remove
 * first find the attribute by its sequence number (AUSEQ) among those GetAll returns, so callers
 * need the AUSEQ that the add method reports.
 */
using System;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using System.Linq;
using RALSATO.Common.Models;

namespace RALSATO.Common.Operations
{
    public class RndvScPaOperations : EntityOperations
    {
        public RnD.Model.IParameter GetParameter(IEventAwareObjectFactory bof, decimal entityId, decimal PG, decimal PGNODE, decimal PA, decimal PANODE)
        {
            // Each lookup keeps only the first match. The ?. makes the result null when no group
            // matches, and a found group without the parameter also gives null. The direct cast
            // throws if the factory object is not an RnD.ICustomizationObjectFactory.
            return ((RnD.ICustomizationObjectFactory)bof.GetCustomizationObjectFactory).AdvancedAPI.Sample.GetSample(entityId).ParameterGroups.FirstOrDefault(x => x.ParameterGroup == PG && x.ParameterGroupNode == PGNODE)?.Parameters.FirstOrDefault(x => x.Parameter == PA && x.ParameterNode == PANODE);
        }
        
        public NewAttributeResult AddAttributeToSampleParameter(IEventAwareObjectFactory uow, decimal SC, decimal PG, decimal PGNODE, decimal PA, decimal PANODE, NewAttribute newAttribute)
        {
            var customizationObjectFactory = uow.GetCustomizationObjectFactory;

            var newAttr = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            newAttr.Value = newAttribute.VALUE;
            var newParameterAttr = uow.SampleParameterAttributes.AssignAttribute(newAttr, SC, PG, PGNODE, PA, PANODE);
            
            var newParameterAttrForJava = new NewAttributeResult
            {
                AUSEQ = newParameterAttr.Sequence.Value,
                VALUE = newParameterAttr.Value,
                SHORT_DESC = newParameterAttr.ShortDescription
            };
            
            return newParameterAttrForJava;
        }
        
        public bool UpdateSampleParameterAttribute(IEventAwareObjectFactory uow, decimal SC, decimal PG, decimal PGNODE, decimal PA, decimal PANODE, AttributeValue attribute)
        {
            // Attributes whose Sequence is null are skipped, so they can never be matched here. If
            // no AUSEQ matches, false is returned and nothing is written.
            var attr = uow.SampleParameterAttributes.GetAll(SC, PG, PGNODE, PA, PANODE).FirstOrDefault(a => a.Sequence != null && a.Sequence.Value == attribute.AUSEQ);
            if (attr == null) return false;

            attr.Value = attribute.VALUE;
            // PANODE overwrites whatever node the stored attribute carried before it is handed to
            // UpdateAttribute.
            attr.ParentNode = PANODE;
            uow.SampleParameterAttributes.UpdateAttribute(attr, SC, PG, PGNODE, PA, PANODE);
            return true;
        }
        
        public bool RemoveAttributeFromSampleParameter(IEventAwareObjectFactory uow, decimal SC, decimal PG, decimal PGNODE, decimal PA, decimal PANODE, AttributeToRemove attribute)
        {
            var attr = uow.SampleParameterAttributes.GetAll(SC, PG, PGNODE, PA, PANODE).FirstOrDefault(a => a.Sequence != null && a.Sequence.Value == attribute.AUSEQ);
            if (attr == null) return false;

            attr.ParentNode = PANODE;
            uow.SampleParameterAttributes.DeleteAttribute(attr, SC, PG, PGNODE, PA, PANODE);
            return true;
        }
    }
}
