/*
 * Shapes how RndvSpContext appears in the OData model through the ModelBuilderBase hooks. It gives
 * the entity an eight-part key and an entity set of the same name, and leaves out RndvContext and
 * RndvMaterial.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpContext_ModelBuilder : ModelBuilderBase<RndvSpContext>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpContext> typeConfig)
        {
            // HasKey calls accumulate, so a row is identified by SP, SP_VERSION, CONTEXT and all
            // five SP_KEY columns together.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.SP_KEY1);
            typeConfig.HasKey(x => x.SP_KEY2);
            typeConfig.HasKey(x => x.SP_KEY3);
            typeConfig.HasKey(x => x.SP_KEY4);
            typeConfig.HasKey(x => x.SP_KEY5);
        }

        protected override EntitySetConfiguration<RndvSpContext> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpContext>("RndvSpContext");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpContext> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvContext);
            typeConfig.Ignore(x => x.RndvMaterial);
        }
    }
}
