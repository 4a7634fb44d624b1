/*
 * Configures RndvCompSyn for the OData model with a three-part key over CP, VERSION and SY, and
 * registers its entity set. It hides history fields and the RndvComp navigation. It also has
 * RndvSyn's builder add its own configuration to the same model builder.
 */
using RnD.Model.EF;
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCompSyn_ModelBuilder : ModelBuilderBase<RndvCompSyn>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvCompSyn> typeConfig)
        {
            // Three successive HasKey calls form one composite key of CP, VERSION and SY.
            typeConfig.HasKey(x => x.CP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.SY);
        }

        protected override EntitySetConfiguration<RndvCompSyn> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvCompSyn>(nameof(RndvCompSyn));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvCompSyn> typeConfig)
        {
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            // Only the RndvComp navigation is hidden here.
            typeConfig.Ignore(x => x.RndvComp);

        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Passing the same builder instance means RndvSyn's configuration is added to the
            // model that holds this entity set.
            new RndvSyn_ModelBuilder().BuildModel(builder);


        }


    }
}
