/*
 * Describes the RndvPrCy OData entity with a ten-part composite key and an entity set of the same
 * name. It renames no column here and hides only the history members and the context link.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common;
using RnD.Common.Attributes;
using RnD.Common.Enums;
using RnD.Model.EF;
using RnD.Security;



namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPrCy_ModelBuilder : ModelBuilderBase<RndvPrCy>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPrCy> typeConfig)
        {
            // All ten HasKey calls add to one composite key, so addressing a single entity needs
            // PR, VERSION, CY, CY_VERSION, CONTEXT and all five CONTEXT_KEY values.
            typeConfig.HasKey(x => x.PR);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CY);
            typeConfig.HasKey(x => x.CY_VERSION);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.CONTEXT_KEY1);
            typeConfig.HasKey(x => x.CONTEXT_KEY2);
            typeConfig.HasKey(x => x.CONTEXT_KEY3);
            typeConfig.HasKey(x => x.CONTEXT_KEY4);
            typeConfig.HasKey(x => x.CONTEXT_KEY5);
        }

        protected override EntitySetConfiguration<RndvPrCy> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPrCy>("RndvPrCy");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPrCy> typeConfig)
        {
            // Unlike the sibling builders, this one renames no column and only drops these
            // members.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            // Navigation properties
            typeConfig.Ignore(x => x.RndvContext);
        }
    }
}
