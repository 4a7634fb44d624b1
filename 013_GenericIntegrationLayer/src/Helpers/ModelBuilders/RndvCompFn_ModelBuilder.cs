/*
 * Describes the RndvCompFn entity to an OData model builder. It builds a three-part composite key
 * and publishes an entity set named after the type. It also strips bookkeeping fields and both
 * navigation properties from the exposed shape.
 */
using RnD.Model.EF;
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCompFn_ModelBuilder : ModelBuilderBase<RndvCompFn>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvCompFn> typeConfig)
        {
            // Each HasKey call adds one more property to the key rather than replacing it, so CP,
            // VERSION and FN together identify a row; an OData key lookup must supply all three.
            typeConfig.HasKey(x => x.CP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.FN);
        }

        protected override EntitySetConfiguration<RndvCompFn> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvCompFn>(nameof(RndvCompFn));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvCompFn> typeConfig)
        {
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            // Both navigations are removed, so this entity appears in the model as flat rows with
            // no links to RndvComp or RndvFn.
            typeConfig.Ignore(x => x.RndvComp);
            typeConfig.Ignore(x => x.RndvFn);


        }


    }
}
