/*
 * Configures RndvStLo for the OData model with a four-part key of ST, VERSION, LO_TYPE and
 * SEQUENCE, an entity set named RndvStLo, and a set of ignored properties with no renames.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStLo_ModelBuilder : ModelBuilderBase<RndvStLo>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStLo> typeConfig)
        {
            typeConfig.HasKey(x => x.ST);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.LO_TYPE);
            typeConfig.HasKey(x => x.SEQUENCE);
        }

        protected override EntitySetConfiguration<RndvStLo> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvStLo>("RndvStLo");
        }


        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStLo> typeConfig)
        {
            // These three members and the fields below are kept out of the published entity type,
            // so only the remaining properties appear in the metadata.
            typeConfig.Ignore(x => x.RndvLo);
            typeConfig.Ignore(x => x.RndvLoType);
            typeConfig.Ignore(x => x.RndvSt);

            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }


    }
}
