/*
 * Registers RndvLoType as an OData entity set keyed on LO_TYPE. Four fields are each replaced by a
 * string companion that takes over their name. Properties for linked types and the history-related
 * fields are left out.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.CodeDom;
using System.Runtime.CompilerServices;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLoType_ModelBuilder : ModelBuilderBase<RndvLoType>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLoType> typeConfig)
        {
            typeConfig.HasKey(x => x.LO_TYPE);
        }

        protected override EntitySetConfiguration<RndvLoType> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvLoType>(nameof(RndvLoType));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvLoType> typeConfig)
        {
            // Each pair hides the original property and renames its _STR counterpart to the hidden
            // name, so ACTIVE_STR is published as ACTIVE. Without the Ignore, two properties would
            // carry the same name.
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";

            typeConfig.Ignore(x => x.RndvStLo);
            typeConfig.Ignore(x => x.RndvRtLo);
            typeConfig.Ignore(x => x.RndvScLo);
            typeConfig.Ignore(x => x.RndvRqLo);
            typeConfig.Ignore(x => x.RndvLo);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
