/*
 * Describes the RndvScPaSpa entity to an OData model builder: a five-part composite key from SC to
 * PANODE, an entity set named after the type, and five members kept out of the published model.
 */
using Microsoft.AspNet.OData.Builder;
using Newtonsoft.Json;
using RnD.BusinessLayer.Interfaces;
using RnD.Common.ExtensionMethods;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    // RndvScPaSpa ModelBuilder
    public class RndvScPaSpa_ModelBuilder : ModelBuilderBase<RndvScPaSpa>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScPaSpa> typeConfig)
        {
            // Each HasKey call appends a key property, so at most one entity exists per SC, PG,
            // PGNODE, PA and PANODE combination.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
        }

        protected override EntitySetConfiguration<RndvScPaSpa> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScPaSpa>(typeof(RndvScPaSpa).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScPaSpa> typeConfig)
        {
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
