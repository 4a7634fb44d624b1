/*
 * Configures RndvEqTp for OData with the single key EQ_TP and an entity set of the same name. Its
 * text columns are published as main and translated pairs, TRANSFERRED is served through its
 * string form, and its three navigation properties are hidden.
 */
using GenericIntegrationLayer.Controllers;
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvEqTp_ModelBuilder : ModelBuilderBase<RndvEqTp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEqTp> typeConfig)
        {
            // Unlike the link types, this type has a one-part key.
            typeConfig.HasKey(r => r.EQ_TP);
        }

        protected override EntitySetConfiguration<RndvEqTp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvEqTp>("RndvEqTp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvEqTp> typeConfig)
        {
            // SHORT_DESC and DESCRIPTION each hide the raw property, publish _MAIN under the
            // original name and publish _COMPUTED under a _TRANSLATED name. Each field therefore
            // becomes two in responses.
            typeConfig.Ignore(r => r.SHORT_DESC);
            typeConfig.Property(r => r.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(r => r.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(r => r.DESCRIPTION);
            typeConfig.Property(r => r.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(r => r.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            // TRANSFERRED is replaced by TRANSFERRED_STR under the same name.
            typeConfig.Ignore(r => r.TRANSFERRED);
            typeConfig.Property(r => r.TRANSFERRED_STR).Name = "TRANSFERRED";
            // Navigation properties to related rows are kept out of responses.
            typeConfig.Ignore(r => r.RndvEqEqTp);
            typeConfig.Ignore(r => r.RndvMtEqTp);
            typeConfig.Ignore(r => r.RndvEqTpLang);
        }
    }
}
