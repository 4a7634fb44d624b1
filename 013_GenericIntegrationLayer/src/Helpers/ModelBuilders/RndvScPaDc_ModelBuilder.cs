/*
 * Describes the RndvScPaDc entity to an OData model builder: a six-part composite key ending in
 * DC, an entity set named after the type, and a set of members kept out of the published model.
 */
using Microsoft.AspNet.OData.Builder;
using Newtonsoft.Json;
using RnD.BusinessLayer.Interfaces;
using RnD.Common.ExtensionMethods;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    // RndvScPaDc ModelBuilder
    public class RndvScPaDc_ModelBuilder : ModelBuilderBase<RndvScPaDc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScPaDc> typeConfig)
        {
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            // With DC as the last key part, one SC, PG, PGNODE, PA and PANODE combination can hold
            // several entities, one per DC value.
            typeConfig.HasKey(x => x.DC);
        }

        protected override EntitySetConfiguration<RndvScPaDc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScPaDc>(typeof(RndvScPaDc).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScPaDc> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvDc);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
