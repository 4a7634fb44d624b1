/*
 * Shapes how RndvSpApproval appears in the OData model through the three ModelBuilderBase hooks:
 * its key, its entity set name, and which properties are exposed or renamed.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpApproval_ModelBuilder : ModelBuilderBase<RndvSpApproval>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpApproval> typeConfig)
        {
            // Each HasKey call adds one key part, so the composite key is SP, SP_VERSION and US
            // together.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.US);
        }

        protected override EntitySetConfiguration<RndvSpApproval> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpApproval>("RndvSpApproval");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpApproval> typeConfig)
        {
            typeConfig.Ignore(x => x.PASSED);
            // PASSED is ignored first so that PASSED_STR can be published under that name.
            typeConfig.Property(x => x.PASSED_STR).Name = "PASSED";
            typeConfig.Ignore(x => x.RndvUs);
            typeConfig.Ignore(x => x.RndvSp);
        }
    }
}
