/*
 * Configures how the RndvIpIe entity appears in an OData model through the ModelBuilderBase hooks.
 * It sets a four-part key and an entity set, and hides some properties while exposing others under
 * new names. It also adds the builders of related types to the same ODataModelBuilder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIpIe_ModelBuilder : ModelBuilderBase<RndvIpIe>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIpIe> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so the four calls together give
            // the composite key IP, VERSION, IE, SEQ.
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvIpIe> RegisterEntitySet(ODataModelBuilder builder)
        {
            // Clients address this entity set under the name RndvIpIe.
            return builder.EntitySet<RndvIpIe>("RndvIpIe");
            
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIpIe> typeConfig)
        {
            // Each flag pair follows one pattern: the original property is dropped and its _STR
            // counterpart takes the original name; without the Ignore, two properties would carry
            // the same name.
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
            typeConfig.Ignore(x => x.MANDATORY);
            typeConfig.Property(x => x.MANDATORY_STR).Name = "MANDATORY";
            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";
            typeConfig.Ignore(x => x.DEF_VAL_TP);
            typeConfig.Property(x => x.DEF_VAL_TP_STR).Name = "DEF_VAL_TP";
            typeConfig.Ignore(x => x.DSP_TP);
            typeConfig.Property(x => x.DSP_TP_STR).Name = "DSP_TP";
            // IEVALUE is dropped, the MAIN value takes its name, and the COMPUTED value is exposed
            // as IEVALUE_TRANSLATED, so clients see both side by side.
            typeConfig.Ignore(x => x.IEVALUE);

            typeConfig.Property(x => x.IEVALUE_MAIN).Name = "IEVALUE";
            typeConfig.Property(x => x.IEVALUE_COMPUTED).Name = "IEVALUE_TRANSLATED";

                      
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
            // The RndvIpIeLang relation stays out of the model, so clients cannot navigate to it
            // from this set.
            typeConfig.Ignore(x => x.RndvIpIeLang);

            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ); // To be used only for fetching query with max lang seq
            typeConfig.Ignore(x => x.EV_SEQ); // To be used only for fetching query with max lang seq
            typeConfig.Ignore(x => x.WHAT); // To be used only for fetching query with history
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION); // To be used only for fetching query with history
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Each related builder registers its own type on the same builder, so these four types
            // join the model that is being built here.
            new RndvIpIeAu_ModelBuilder().BuildModel(builder);
            new RndvIpIeFormula_ModelBuilder().BuildModel(builder);
            new RndvIpIePs_ModelBuilder().BuildModel(builder);
            new RndvIpIeSpreadSheet_ModelBuilder().BuildModel(builder);
        }
    }
}
