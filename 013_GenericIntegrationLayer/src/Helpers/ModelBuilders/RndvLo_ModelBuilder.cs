/*
 * Registers RndvLo as an OData entity set keyed on LO, and through BuildRelatedEntities adds the
 * RndvLoAu and RndvLoAl sets to the same builder. The model shows string versions of four fields.
 * The main text of SHORT_DESC and DESCRIPTION keeps the original names, and the computed text gets
 * a _TRANSLATED suffix. Properties for linked types and the history fields are left out.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.CodeDom;
using System.Runtime.CompilerServices;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLo_ModelBuilder : ModelBuilderBase<RndvLo>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLo> typeConfig)
        {
            typeConfig.HasKey(x => x.LO);
        }

        protected override EntitySetConfiguration<RndvLo> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvLo>(nameof(RndvLo));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvLo> typeConfig)
        {
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";
            // SHORT_DESC and DESCRIPTION are each split into two published properties. The _MAIN
            // value takes the original name and the _COMPUTED value gets a _TRANSLATED suffix, so
            // DESCRIPTION_COMPUTED appears as DESCRIPTION_TRANSLATED.
            typeConfig.Ignore(x => x.SHORT_DESC);            
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";            
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);            
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";            
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.RndvEq);
            typeConfig.Ignore(x => x.RndvLoType);
            typeConfig.Ignore(x => x.RndvLoLang);
            typeConfig.Ignore(x => x.RndvMaterialLo);
            typeConfig.Ignore(x => x.RndvBomHeader);
            typeConfig.Ignore(x => x.RndvContact);
            typeConfig.Ignore(x => x.RndvStLo);
            typeConfig.Ignore(x => x.RndvRtLo);
            typeConfig.Ignore(x => x.RndvScLo);
            typeConfig.Ignore(x => x.RndvRqLo);
            typeConfig.Ignore(x => x.RndvFmMatPrice);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        /// <summary>
        /// Passes the same builder to each child builder so their entity sets land in the one model
        /// being built. RndvLoType is not added by this method, even though its property is ignored
        /// above.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvLoAu_ModelBuilder().BuildModel(builder);
            new RndvLoAl_ModelBuilder().BuildModel(builder);
        }
    }
}
