/*
 * Defines the OData shape of RndvUnit and, through BuildRelatedEntities, also registers
 * RndvUnitLang in the same ODataModelBuilder. The key is UNIT_ID. UNIT is replaced in the model by
 * its MAIN and COMPUTED variants, and LOG_HS by its string form.
 */
using System.Web;
using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Security;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvUnit_ModelBuilder : ModelBuilderBase<RndvUnit>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvUnit> typeConfig)
        {
            typeConfig.HasKey(x => x.UNIT_ID);
        }

        protected override EntitySetConfiguration<RndvUnit> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvUnit>("RndvUnit");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvUnit> typeConfig)
        {
            // Ignore other properties
            typeConfig.Ignore(x => x.UNIT);
            // Because UNIT is ignored just above, its name is free, so UNIT_MAIN is published as
            // UNIT and UNIT_COMPUTED as UNIT_TRANSLATED.
            typeConfig.Property(x => x.UNIT_MAIN).Name = "UNIT";
            typeConfig.Property(x => x.UNIT_COMPUTED).Name = "UNIT_TRANSLATED";
            typeConfig.Ignore(x => x.EnableHistory);
            // RndvUnitLang is hidden as a member here, but it still gets its own entity set
            // through BuildRelatedEntities below.
            typeConfig.Ignore(x => x.RndvUnitLang);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Passing in the same builder means RndvUnitLang's key, entity set and ignored members
            // all become part of this model rather than a separate one.
            new RndvUnitLang_ModelBuilder().BuildModel(builder);
        }
    }
}
