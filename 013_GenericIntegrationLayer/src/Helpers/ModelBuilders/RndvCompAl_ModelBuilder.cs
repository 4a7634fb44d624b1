/*
 * Configures how the RndvCompAl entity appears in an OData model. It sets a composite key,
 * publishes the entity set under the name RndvCompAl, and leaves several members and navigation
 * properties out of the model.
 */
using LorriVio.RALSATO.Common;
using RnD.Common.Enums;
using GenericIntegrationLayer.Helpers;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCompAl_ModelBuilder : ModelBuilderBase<RndvCompAl>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvCompAl> typeConfig)
        {
            // Each HasKey call adds one more key property, so CP, VERSION and AL together identify
            // a row.
            typeConfig.HasKey(x => x.CP);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.AL);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvCompAl>  RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvCompAl>("RndvCompAl");
        }

        protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvCompAl> typeConfig)
        {
            // Ignored members stay on the class but are left out of the model.
            typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);
			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
			typeConfig.Ignore(x => x.RndvComp);
			typeConfig.Ignore(x => x.RndvAl);
					}


    }
}
