/*
 * Finds info fields on a sample's info cards, through the sample from the advanced API or through
 * the lazy SampleInfoField query. Document changes are passed to that same store.
 */
using System.Linq;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Model;

namespace RALSATO.Common.Operations
{
    public class RndvScIiOperations : InfoFieldOperations
    {
        public override IInfoField GetInfoField(IEventAwareObjectFactory bof, decimal entityId, decimal IC, decimal ICNODE, decimal II, decimal IINODE, decimal? entityVersion = null)
        {
            // As with info cards, the customization factory must be castable to
            // RnD.ICustomizationObjectFactory. Each lookup step passes on null when nothing
            // matches.
            var api = ((RnD.ICustomizationObjectFactory)bof.GetCustomizationObjectFactory).AdvancedAPI;
            var sampleItem = api.Sample.GetSample(entityId);
            var infoCard = sampleItem?.InfoCards.FirstOrDefault(x => x.ID == IC && x.NodeNumber == ICNODE);
            return infoCard?.InfoFields.FirstOrDefault(x => x.ID == II && x.InfoFieldNodeNumber == IINODE);
        }



        public InfoFieldFullDTO GetInfoFieldLazy(IEventAwareObjectFactory uow, decimal entityId, decimal IC, decimal ICNODE, decimal II, decimal IINODE, decimal? entityVersion = null)
        {
            // Gets DTOs of the card's fields, narrowed to one by field ID and field node.
            var infoFields = uow.SampleInfoField.GetLazy(entityId, IC, ICNODE, true);
            return infoFields?.FirstOrDefault(i => i.ID == II && i.InfoFieldNodeNumber == IINODE);
        }


        public override void AssignDocuments(IEventAwareObjectFactory uow, InfoFieldFullDTO newInfoField, InfoFieldFullDTO oldInfoField)
        {
            uow.SampleInfoField.UpdateInfoFieldDocuments(newInfoField, oldInfoField);
        }

    }
}
