/*
 * Serves specification info fields in three ways: it looks one up through the full specification
 * by section and node numbers, reads one without its texts, and saves document changes by passing
 * the new and old field states to the specification info field store.
 */
using RnD.Model;
using RnD.Model.BaseTypes;
using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common.Enums;
using RnD.BusinessLayer.Interfaces.Belmebex.Model;
using RnD.Common;
using System.Linq;

namespace RALSATO.Common.Operations
{
    public class RndvSpIiOperations : InfoFieldOperations
    {
        /// <summary>
        /// Returns null when the specification, or the section matching IC and ICNODE, is missing.
        /// Otherwise it returns the field matching II and IINODE, or null if none matches.
        /// </summary>
        public override IInfoField GetInfoField(IEventAwareObjectFactory bof, decimal entityId, decimal IC, decimal ICNODE, decimal II, decimal IINODE, decimal? entityVersion = null)
        {
            RndvSpOperations spOperation = new RndvSpOperations();
            var spec = spOperation.GetSpecification(bof, entityId, entityVersion);
            var section = spec?.InfoCards.FirstOrDefault(x => x.ID == IC && x.NodeNumber == ICNODE);
            if (section == null)
            {
                return null;
            }
            return section.InfoFields.FirstOrDefault(x => x.ID == II && x.InfoFieldNodeNumber == IINODE);
        }

        /// <summary>
        /// Obtiene un campo de información sin los textos
        /// </summary>
        public InfoFieldFullDTO GetInfoFieldLazy(IEventAwareObjectFactory uow, decimal entityId,  decimal ICNODE, decimal II, decimal entityVersion)
        {
            return uow.Belmebex.SpecificationInfoField.GetLazy(entityId, entityVersion, ICNODE, II);
        }

        /// <summary>
        /// Asigna las imágenes a un campo de información por sección
        /// </summary>
        public override void AssignDocuments(IEventAwareObjectFactory uow, InfoFieldFullDTO newInfoField, InfoFieldFullDTO oldInfoField)
        {
            // Document assignment is a plain update of the whole field, given its new and previous
            // states.
            uow.Belmebex.SpecificationInfoField.Update(newInfoField, oldInfoField);
        }
    }
}
