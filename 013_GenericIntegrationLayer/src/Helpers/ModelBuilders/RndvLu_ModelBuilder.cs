/*
 * Registers RndvLu as an OData entity set keyed on LU plus SEQ. STRING_VAL_MAIN is published as
 * STRING_VAL, and STRING_VAL_COMPUTED as STRING_VAL_TRANSLATED.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.CodeDom;
using System.Runtime.CompilerServices;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLu_ModelBuilder : ModelBuilderBase<RndvLu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLu> typeConfig)
        {
            // The two HasKey calls together build a composite key.
            typeConfig.HasKey(x => x.LU);
            typeConfig.HasKey(x => x.SEQ);

        }

        protected override EntitySetConfiguration<RndvLu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvLu>(nameof(RndvLu));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvLu> typeConfig)
        {
            // Ignoring STRING_VAL frees its name for STRING_VAL_MAIN, so the model has a single
            // STRING_VAL property.
            typeConfig.Ignore(x => x.STRING_VAL);

            typeConfig.Property(x => x.STRING_VAL_MAIN).Name = "STRING_VAL";
            typeConfig.Property(x => x.STRING_VAL_COMPUTED).Name = "STRING_VAL_TRANSLATED";

            typeConfig.Ignore(x => x.RndvLuLang);
        }
    }
}
