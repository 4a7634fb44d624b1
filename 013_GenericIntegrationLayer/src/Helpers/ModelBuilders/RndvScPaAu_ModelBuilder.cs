/*
 * Describes the RndvScPaAu entity to an OData model builder: a seven-part composite key, an entity
 * set named after the type, and a mapping that hides several members and publishes two others
 * under different names.
 */
using Microsoft.AspNet.OData.Builder;
using Newtonsoft.Json;
using RnD.BusinessLayer.Interfaces;
using RnD.Common.ExtensionMethods;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    // RndvScPaAu ModelBuilder
    public class RndvScPaAu_ModelBuilder : ModelBuilderBase<RndvScPaAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScPaAu> typeConfig)
        {
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvScPaAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            // typeof(RndvScPaAu).Name gives "RndvScPaAu", which becomes the entity set name
            // clients use in the service URL.
            return builder.EntitySet<RndvScPaAu>(typeof(RndvScPaAu).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScPaAu> typeConfig)
        {
            // VALUE is removed first so the name "VALUE" is free for VALUE_MAIN below; a client
            // reading VALUE gets VALUE_MAIN's data, and VALUE_COMPUTED appears as
            // VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);

            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            // The members ignored from here on are left out of the published model, so clients can
            // neither read nor filter on them.
            typeConfig.Ignore(x => x.RndvScPaAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.WHY);
        }
    }
}
