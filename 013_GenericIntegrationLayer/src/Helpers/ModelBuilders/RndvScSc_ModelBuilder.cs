/*
 * Describes the RndvScSc entity to an OData model builder with a two-part key and an entity set
 * named after the type; no members are hidden or renamed here.
 */
using Microsoft.AspNet.OData.Builder;
using Newtonsoft.Json;
using RnD.BusinessLayer.Interfaces;
using RnD.Common.ExtensionMethods;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    // RndvScSc ModelBuilder
    public class RndvScSc_ModelBuilder : ModelBuilderBase<RndvScSc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScSc> typeConfig)
        {
            // SC and SC_CHILD together form the key, so one SC can appear in many entities, one
            // per SC_CHILD value.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.SC_CHILD);
        }

        protected override EntitySetConfiguration<RndvScSc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScSc>(typeof(RndvScSc).Name);
        }
    }
}
