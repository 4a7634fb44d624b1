/*
 * Configures the RndvWfSc entity for the OData model with a two-part key of WF and SC, an entity
 * set named RndvWfSc, and a list of members hidden from clients.
 */
using Microsoft.AspNet.OData.Builder;
using System.Web;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWfSc_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvWfSc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvWfSc> typeConfig)
        {
            // The two HasKey calls build a composite key, so each record is addressed by both WF
            // and SC.
            typeConfig .HasKey(x => x.WF);
            typeConfig .HasKey(x => x.SC);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvWfSc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvWfSc>("RndvWfSc");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvWfSc> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvWf);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            
        }

    }
}
