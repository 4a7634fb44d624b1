/*
 * Configures RndvRqIiPpsgCell for OData: a six-part composite key, the entity set
 * RndvRqIiPpsgCell, main and translated variants published under the names of two hidden text
 * members, several members hidden outright, and the RndvRqIiPpsgRow type added to the same
 * builder.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRqIiPpsgCell_ModelBuilder : ModelBuilderBase<RndvRqIiPpsgCell>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvRqIiPpsgCell> typeConfig)
        {
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.PR_SEQ);
            typeConfig.HasKey(x => x.LY_SEQ);
        }

        protected override EntitySetConfiguration<RndvRqIiPpsgCell> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRqIiPpsgCell>("RndvRqIiPpsgCell");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRqIiPpsgCell> typeConfig)
        {
            // Hiding LY_DSP_TITLE frees its name for LY_DSP_TITLE_MAIN, and LY_DSP_TITLE_COMPUTED
            // appears as LY_DSP_TITLE_TRANSLATED.
            typeConfig.Ignore(x => x.LY_DSP_TITLE);
            typeConfig.Property(x => x.LY_DSP_TITLE_MAIN).Name = "LY_DSP_TITLE";
            typeConfig.Property(x => x.LY_DSP_TITLE_COMPUTED).Name = "LY_DSP_TITLE_TRANSLATED";

            typeConfig.Ignore(x => x.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_MAIN).Name = "VALUE_S";
            typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";

            // These members are left out with nothing published in their place.
            typeConfig.Ignore(x => x.VALUE__S);

            typeConfig.Ignore(x => x.InternalFormat);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

            typeConfig.Ignore(x => x.RndvRqIiPpsgCellLang);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Passing the same builder keeps the row type in the model built here.
            new RndvRqIiPpsgRow_ModelBuilder().BuildModel(builder);
        }

    }
}
