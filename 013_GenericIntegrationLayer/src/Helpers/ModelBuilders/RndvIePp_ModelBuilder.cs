/*
 * Publishes RndvIePp as an OData entity set keyed on IE and IE_VERSION. Only its two navigation
 * properties are hidden.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIePp_ModelBuilder : ModelBuilderBase<RndvIePp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIePp> typeConfig)
        {
            // Unlike the other IE sets, which key on VERSION, this key is the pair IE and
            // IE_VERSION.
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.IE_VERSION);
        }


        protected override EntitySetConfiguration<RndvIePp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIePp>("RndvIePp");
        }


        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIePp> typeConfig)
        {
            //Ignore navigation properties
            typeConfig.Ignore(x => x.RndvIe);
            // No scalar fields are ignored here, so all other properties stay visible.
            typeConfig.Ignore(x => x.RndvLy);
        }
    }
}
