/*
 * Configures RndvStDc for the OData model with a four-part key of ST, VERSION, DC and DC_VERSION,
 * an entity set named RndvStDc, and two ignored properties.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStDc_ModelBuilder : ModelBuilderBase<RndvStDc>
    {
         protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStDc> typeConfig)
        {
              typeConfig.HasKey(x => x.ST);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.DC);
            typeConfig.HasKey(x => x.DC_VERSION);
        }

        protected override EntitySetConfiguration<RndvStDc> RegisterEntitySet(ODataModelBuilder builder)
        {
           return builder.EntitySet<RndvStDc>("RndvStDc");
        }

         protected override void IgnoreProperties(EntityTypeConfiguration<RndvStDc> typeConfig)
        {

            // Ignored properties are left out of the published entity type and its metadata, so
            // clients never see them.
            typeConfig.Ignore(x => x.RndvDc);
            typeConfig.Ignore(x => x.RndvSt);

        }

    }
}
