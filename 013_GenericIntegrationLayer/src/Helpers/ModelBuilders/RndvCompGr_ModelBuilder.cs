/*
 * Configures the OData view of RndvCompGr. It builds a composite key over CP, VERSION and GR and
 * registers an entity set named after the type. It hides history fields and both navigation
 * properties.
 */
using RnD.Model.EF;
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCompGr_ModelBuilder : ModelBuilderBase<RndvCompGr>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvCompGr> typeConfig)
        {
            // HasKey calls accumulate, so the key is the combination CP + VERSION + GR; a lookup
            // missing any part does not match.
            typeConfig.HasKey(x => x.CP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.GR);
        }

        protected override EntitySetConfiguration<RndvCompGr> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvCompGr>(nameof(RndvCompGr));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvCompGr> typeConfig)
        {
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            // Dropping RndvComp and RndvGr leaves only scalar properties exposed on this set.
            typeConfig.Ignore(x => x.RndvComp);
            typeConfig.Ignore(x => x.RndvGr);


        }


    }
}
