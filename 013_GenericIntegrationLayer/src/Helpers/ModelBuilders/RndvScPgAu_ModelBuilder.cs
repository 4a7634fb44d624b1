/*
 * Describes the RndvScPgAu entity to an OData model builder: a five-part composite key without PA
 * or PANODE, an entity set named after the type, and a mapping that hides several members and
 * renames two.
 */
using Microsoft.AspNet.OData.Builder;
using Newtonsoft.Json;
using RnD.BusinessLayer.Interfaces;
using RnD.Common.ExtensionMethods;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    // RndvScPgAu ModelBuilder
    public class RndvScPgAu_ModelBuilder : ModelBuilderBase<RndvScPgAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScPgAu> typeConfig)
        {
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvScPgAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScPgAu>(typeof(RndvScPgAu).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScPgAu> typeConfig)
        {
            // VALUE must be ignored before VALUE_MAIN takes the name "VALUE", or the model would
            // hold two properties with that name; VALUE_COMPUTED is published as VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvScPgAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.WHY);
        }
    }
}
