/*
 * Configures how RndvIpIeAu entities appear in an OData model. The overrides supply a composite
 * key, the entity set name, and the members to hide or rename, and ModelBuilderBase decides when
 * each override runs.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIpIeAu_ModelBuilder : ModelBuilderBase<RndvIpIeAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIpIeAu> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so these six calls together form
            // one composite key.
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvIpIeAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIpIeAu>("RndvIpIeAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIpIeAu> typeConfig)
        {
            // VALUE is hidden first so that VALUE_MAIN can be renamed to VALUE without two members
            // sharing that name in the model.
            typeConfig.Ignore(x => x.VALUE);

            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            typeConfig.Ignore(x => x.RndvIpIe);
            typeConfig.Ignore(x => x.RndvIpIeAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

    }
}
