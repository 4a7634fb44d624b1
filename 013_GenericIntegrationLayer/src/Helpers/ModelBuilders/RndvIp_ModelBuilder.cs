/*
 * Configures the RndvIp entity for an OData model through the ModelBuilderBase hooks, with a
 * composite key of IP and VERSION and an entity set named RndvIp. The property map hides the
 * original flag and text columns. It exposes their string, main and translated counterparts under
 * the names clients see. Of the related Rndv types, the listed relations are ignored, and RndvIpAu
 * and RndvIpIe are brought into the model through their own builders.
 */
using RnD.Model.EF;
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIp_ModelBuilder : ModelBuilderBase<RndvIp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIp> typeConfig)
        {
            // Both HasKey calls add to the key, giving the composite key IP plus VERSION; the
            // RndvIpIe key starts with the same two properties.
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.VERSION);
        }

        protected override EntitySetConfiguration<RndvIp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIp>("RndvIp");
            
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIp> typeConfig)
        {
            // Each of these nine flags is hidden, and its _STR form takes over the original name;
            // without the Ignore, two properties would share one name in the model.
            typeConfig.Ignore(x => x.IS_TEMPLATE);
            typeConfig.Property(x => x.IS_TEMPLATE_STR).Name = "IS_TEMPLATE";
            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";


            // The three text fields share one pattern: the original is hidden, MAIN is exposed
            // under the original name, and COMPUTED gets the same name with _TRANSLATED appended,
            // for example DESCRIPTION and DESCRIPTION_TRANSLATED.
            typeConfig.Ignore(x => x.DESCRIPTION);//original
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION"; 
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.SHORT_DESC); //original
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";

            // These related collections and references stay out of the model, so clients cannot
            // navigate from RndvIp to them.
            typeConfig.Ignore(x => x.RndvEnIc);
            typeConfig.Ignore(x => x.RndvFrIp);
            typeConfig.Ignore(x => x.RndvIpAc);
            typeConfig.Ignore(x => x.RndvIpLang);
            typeConfig.Ignore(x => x.RndvPlIc);
            typeConfig.Ignore(x => x.RndvPtCellIp);
            typeConfig.Ignore(x => x.RndvPtIp);
            typeConfig.Ignore(x => x.RndvRqIc);
            typeConfig.Ignore(x => x.RndvRtIp);
            typeConfig.Ignore(x => x.RndvRtIpAu);
            typeConfig.Ignore(x => x.RndvSchEvIc);
            typeConfig.Ignore(x => x.RndvScIc);
            typeConfig.Ignore(x => x.RndvStIp);
            typeConfig.Ignore(x => x.RndvStIpAu);
            typeConfig.Ignore(x => x.RndvWfTpIp);
            typeConfig.Ignore(x => x.RndvWsIc);
            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ); // To be used only for fetching query with max lang seq
            typeConfig.Ignore(x => x.EV_SEQ); // To be used only for fetching query with max lang seq
            typeConfig.Ignore(x => x.WHAT); // To be used only for fetching query with history
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION); // To be used only for fetching query with history
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Building RndvIpIe here also runs its own related builders, so its Au, Formula, Ps
            // and SpreadSheet types end up in this model too.
            new RndvIpAu_ModelBuilder().BuildModel(builder);
            new RndvIpIe_ModelBuilder().BuildModel(builder);
        }
    }
}
