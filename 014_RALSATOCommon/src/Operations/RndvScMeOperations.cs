/*
 * Reads and edits the attributes attached to a method on a sample, where the method sits under a
 * parameter that sits under a parameter group. Each level is addressed by an ID and a node number,
 * so every call carries seven keys besides the attribute data. GetMethod walks the loaded sample,
 * while the attribute methods use SampleParameterMethodAttributes. Adding an attribute returns the
 * sequence that update and remove later match as AUSEQ.
 */
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.Model.BaseTypes;
using System;
using System.Linq;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Model;
using RALSATO.Common.Models;

namespace RALSATO.Common.Operations
{
    public class RndvScMeOperations : EntityOperations
    {
        public IMethod GetMethod(IEventAwareObjectFactory bof, decimal entityId, decimal PG, decimal PGNODE, decimal PA, decimal PANODE, decimal ME,decimal MENODE)
        {
            // Each step needs both ID and node to match, so PG=3 with PGNODE=1000 skips a group 3
            // at node 2000. A null at any level gives null.
            var sampleItem = ((RnD.ICustomizationObjectFactory)bof.GetCustomizationObjectFactory).AdvancedAPI.Sample.GetSample(entityId);
            var parameterGroup = sampleItem?.ParameterGroups.FirstOrDefault(x => x.ParameterGroup == PG && x.ParameterGroupNode == PGNODE);
            var parameter = parameterGroup?.Parameters.FirstOrDefault(x => x.Parameter == PA && x.ParameterNode == PANODE);
            return parameter?.Methods.FirstOrDefault(x => x.Method == ME && x.MethodNode == MENODE);
        }

        

        public NewAttributeResult AddMethodAttribute(IEventAwareObjectFactory uow, decimal SC, decimal PG, decimal PGNODE, decimal PA, decimal PANODE, decimal ME, decimal MENODE, NewAttribute newAttribute)
        {
            var header = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            header.Value = newAttribute.VALUE;
            header.ParentId = SC;
            header.ParameterGroup = PG;
            header.ParameterGroupNode = PGNODE;
            header.Parameter = PA;
            header.ParameterNode = PANODE;
            // Unlike info card attributes, the method goes into SecondaryParentId and the method
            // node into ParentNode, while group and parameter have their own fields.
            header.SecondaryParentId = ME;
            header.ParentNode = MENODE;
            var attachedAtt = uow.SampleParameterMethodAttributes.AssignAttribute(header);
            NewAttributeResult returnObj = new NewAttributeResult()
            {
                AUSEQ = attachedAtt.Sequence.Value,
                VALUE = attachedAtt.Value,
                SHORT_DESC = attachedAtt.ShortDescription
            };
            return returnObj;
        }
        public bool UpdateMethodAttribute(IEventAwareObjectFactory uow, decimal SC, decimal PG, decimal PGNODE, decimal PA, decimal PANODE, decimal ME,decimal MENODE, AttributeValue attribute)
        {
            // GetAll already narrows by all seven keys, so only the sequence is compared here and
            // ParentId is not checked.
            var att = uow.SampleParameterMethodAttributes.GetAll(SC, PG, PGNODE, PA, PANODE, ME, MENODE).FirstOrDefault(au => au.Sequence.HasValue && au.Sequence.Value == attribute.AUSEQ);
            if (att == null)
            {
                // False tells the caller that no attribute with that sequence exists under this
                // method.
                return false;
            }

            att.Value = attribute.VALUE;
            // The hierarchy keys are written back from the arguments before UpdateAttribute, as
            // RemoveMethodAttribute does before DeleteAttribute.
            att.ParameterGroup = PG;
            att.ParameterGroupNode = PGNODE;
            att.Parameter = PA;
            att.ParameterNode = PANODE;
            att.SecondaryParentId = ME;
            att.ParentNode = MENODE;
            uow.SampleParameterMethodAttributes.UpdateAttribute(att);
            return true;
        }
        public bool RemoveMethodAttribute(IEventAwareObjectFactory uow, decimal SC, decimal PG, decimal PGNODE, decimal PA, decimal PANODE, decimal ME, decimal MENODE, AttributeToRemove attribute)
        {
            var att = uow.SampleParameterMethodAttributes.GetAll(SC, PG, PGNODE, PA, PANODE, ME, MENODE).FirstOrDefault(au => au.Sequence.HasValue && au.Sequence.Value == attribute.AUSEQ);
            if (att == null)
            {
                return false;
            }
            att.ParameterGroup = PG;
            att.ParameterGroupNode = PGNODE;
            att.Parameter = PA;
            att.ParameterNode = PANODE;
            att.SecondaryParentId = ME;
            att.ParentNode = MENODE;
            uow.SampleParameterMethodAttributes.DeleteAttribute(att);
            return true;
        }


    }
}
