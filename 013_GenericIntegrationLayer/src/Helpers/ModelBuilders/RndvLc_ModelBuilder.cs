/*
 * Configures how the RndvLc entity appears in an OData model. It sets the key and the entity set
 * name, and shapes which properties are published and under what names. It then has the builders
 * of related entities add their own types to the same ODataModelBuilder. The four methods override
 * ModelBuilderBase<RndvLc>, which decides when each one runs. Shaping hides several members and
 * publishes their _STR, _MAIN or _COMPUTED counterparts under the hidden names. It also removes
 * navigation collections and other fields from the model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLc_ModelBuilder : ModelBuilderBase<RndvLc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLc> typeConfig)
        {
            // LC is the only key property, so OData addresses a single RndvLc by its LC value.
            typeConfig.HasKey(x => x.LC);
        }

        protected override EntitySetConfiguration<RndvLc> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The entity set name "RndvLc" becomes the segment clients use in query URLs, so
            // renaming it changes the route.
            return builder.EntitySet<RndvLc>("RndvLc");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvLc> typeConfig)
        {
            // Each pair hides a member and gives its _STR counterpart the hidden member's name.
            // The Ignore has to stay, or two model properties would share one name.
            typeConfig.Ignore(x => x.IS_TEMPLATE);
            typeConfig.Property(x => x.IS_TEMPLATE_STR).Name = "IS_TEMPLATE";

            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";

            // NAME is split in two: NAME_MAIN is published as NAME, and NAME_COMPUTED is published
            // as NAME_TRANSLATED.
            typeConfig.Ignore(x => x.NAME);
            typeConfig.Property(x => x.NAME_MAIN).Name = "NAME";
            typeConfig.Property(x => x.NAME_COMPUTED).Name = "NAME_TRANSLATED";

            // DESCRIPTION follows the same split as NAME: DESCRIPTION_MAIN is published as
            // DESCRIPTION, and DESCRIPTION_COMPUTED as DESCRIPTION_TRANSLATED.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";


            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";

            // These navigation members are kept out of the RndvLc type, so its model carries no
            // links to these entity types and clients cannot expand them from it.
            typeConfig.Ignore(x => x.RndvAl);
            typeConfig.Ignore(x => x.RndvCh);
            typeConfig.Ignore(x => x.RndvCm);
            typeConfig.Ignore(x => x.RndvComp);
            typeConfig.Ignore(x => x.RndvCy);
            typeConfig.Ignore(x => x.RndvEq);
            typeConfig.Ignore(x => x.RndvEt);
            typeConfig.Ignore(x => x.RndvFn);
            typeConfig.Ignore(x => x.RndvFr);
            typeConfig.Ignore(x => x.RndvGr);
            typeConfig.Ignore(x => x.RndvIe);
            typeConfig.Ignore(x => x.RndvIp);
            typeConfig.Ignore(x => x.RndvLcLang);
            typeConfig.Ignore(x => x.RndvLcLc);
            typeConfig.Ignore(x => x.RndvLcs);
            typeConfig.Ignore(x => x.RndvLcSs);
            typeConfig.Ignore(x => x.RndvLcTr);
            typeConfig.Ignore(x => x.RndvLo);
            typeConfig.Ignore(x => x.RndvLoType);
            typeConfig.Ignore(x => x.RndvLy);
            typeConfig.Ignore(x => x.RndvMt);
            typeConfig.Ignore(x => x.RndvPl);
            typeConfig.Ignore(x => x.RndvPlIc);
            typeConfig.Ignore(x => x.RndvPlt);
            typeConfig.Ignore(x => x.RndvPp);
            typeConfig.Ignore(x => x.RndvPr);
            typeConfig.Ignore(x => x.RndvPt);
            typeConfig.Ignore(x => x.RndvReg);
            typeConfig.Ignore(x => x.RndvRq);
            typeConfig.Ignore(x => x.RndvRqIc);
            typeConfig.Ignore(x => x.RndvRt);
            typeConfig.Ignore(x => x.RndvSc);
            typeConfig.Ignore(x => x.RndvSch);
            typeConfig.Ignore(x => x.RndvScht);
            typeConfig.Ignore(x => x.RndvScIc);
            typeConfig.Ignore(x => x.RndvScMe);
            typeConfig.Ignore(x => x.RndvScPa);
            typeConfig.Ignore(x => x.RndvScPg);
            typeConfig.Ignore(x => x.RndvSd);
            typeConfig.Ignore(x => x.RndvSp);
            typeConfig.Ignore(x => x.RndvSpIc);
            typeConfig.Ignore(x => x.RndvSt);
            typeConfig.Ignore(x => x.RndvStype);
            typeConfig.Ignore(x => x.RndvSyn);
            typeConfig.Ignore(x => x.RndvTk);
            typeConfig.Ignore(x => x.RndvWf);
            typeConfig.Ignore(x => x.RndvWfIc);
            typeConfig.Ignore(x => x.RndvWfTp);
            typeConfig.Ignore(x => x.RndvWp);
            typeConfig.Ignore(x => x.RndvWs);
            typeConfig.Ignore(x => x.RndvWsIc);
            typeConfig.Ignore(x => x.RndvWt);

            // These members are removed from the model, so they do not appear in responses and
            // clients cannot select or filter on them.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Each related builder adds its own entity type to the same builder instance, so the
            // finished model holds those types alongside RndvLc. Each call creates a new builder
            // object.
            new RndvLcAf_ModelBuilder().BuildModel(builder);
            new RndvLcAu_ModelBuilder().BuildModel(builder);
            new RndvLcFa_ModelBuilder().BuildModel(builder);
            new RndvLcFaUp_ModelBuilder().BuildModel(builder);
            new RndvLcFaUs_ModelBuilder().BuildModel(builder);
            new RndvLcLcType_ModelBuilder().BuildModel(builder);
            new RndvLcSs_ModelBuilder().BuildModel(builder);
            new RndvLcType_ModelBuilder().BuildModel(builder);
            new RndvLcTr_ModelBuilder().BuildModel(builder);
        }
    }
}
