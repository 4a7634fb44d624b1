/*
 * Adds, updates and removes attributes on an info card within one version of a specification,
 * through the SpecificationInfoCardAttributes collection reached via uow.Belmebex. As with
 * parameter groups, the keys travel on the attribute object. ParentId holds the specification,
 * ParentVersion its version, SecondaryParentId the card and ParentNode the card node.
 */
using System;
using System.Linq;
using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;

namespace RALSATO.Common.Operations
{
    public class RndvSpIcOperations : EntityOperations
    {

        public NewAttributeResult AddAttributeToSpecificationInfoCard(IEventAwareObjectFactory uow, decimal SP, decimal SPVERSION, decimal IC, decimal IcNode, NewAttribute newAttribute)
        {

            var newAttr = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            newAttr.Value = newAttribute.VALUE;
            newAttr.ParentId = SP;
            newAttr.ParentNode = IcNode;
            newAttr.ParentVersion = SPVERSION;
            newAttr.SecondaryParentId = IC;
            var newIcAttr = uow.Belmebex.SpecificationInfoCardAttributes.AssignAttribute(newAttr);

            var newIcAttrForJava = new NewAttributeResult
            {
                AUSEQ = newIcAttr.Sequence.Value,
                VALUE = newIcAttr.Value,
                SHORT_DESC = newIcAttr.ShortDescription
            };

            return newIcAttrForJava;
        }

        public bool UpdateSpecInfoCardAttribute(IEventAwareObjectFactory uow, decimal SP, decimal SPVERSION, decimal IC, decimal IcNode, AttributeValue attribute)
        {
            // A match needs sequence AUSEQ, ParentId SP and ParentVersion SPVERSION, all non-null.
            // With SPVERSION 3, an attribute stored under version 2 of the same specification is
            // ignored, and the method returns false if nothing else matches.
            var attr = uow.Belmebex.SpecificationInfoCardAttributes.GetAll(SP, SPVERSION, IC, IcNode).FirstOrDefault(a => a.Sequence != null && (a.Sequence.Value == attribute.AUSEQ && (a.ParentId != null && (a.ParentId.Value == SP && (a.ParentVersion != null && a.ParentVersion.Value == SPVERSION)))));
            if (attr == null) return false;

            attr.Value = attribute.VALUE;
            attr.ParentNode = IcNode;
            uow.Belmebex.SpecificationInfoCardAttributes.UpdateAttribute(attr);
            return true;
        }

        public bool RemoveSpecInfoCardAttribute(IEventAwareObjectFactory uow, decimal SP, decimal SPVERSION, decimal IC, decimal IcNode, AttributeToRemove attribute)
        {
            var attr = uow.Belmebex.SpecificationInfoCardAttributes.GetAll(SP, SPVERSION, IC, IcNode).FirstOrDefault(a => a.Sequence != null && (a.Sequence.Value == attribute.AUSEQ && (a.ParentId != null && (a.ParentId.Value == SP && (a.ParentVersion != null && a.ParentVersion.Value == SPVERSION)))));
            if (attr == null) return false;

            // IcNode is copied onto the found attribute, since DeleteAttribute takes the object
            // alone.
            attr.ParentNode = IcNode;
            uow.Belmebex.SpecificationInfoCardAttributes.DeleteAttribute(attr);
            return true;
        }
    }
}
