/*
 * Registers RndvPpAu in an OData model as the "RndvPpAu" entity set, with a ten-part composite key
 * and its VALUE field split into main and translated values. This builder does not override
 * BuildRelatedEntities.
 */
using RnD.Model.EF;
using RnD.Common.Enums;

using System.ComponentModel.DataAnnotations.Schema;

using Microsoft.AspNet.OData.Builder;
using Ninject;



namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPpAu_ModelBuilder : ModelBuilderBase<RndvPpAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPpAu> typeConfig)
        {
            // The ten HasKey calls build one composite key, so a single entity is identified only
            // when PP, VERSION, CONTEXT, all five CONTEXT_KEY values, AU and AUSEQ are given.
            typeConfig.HasKey(x => x.PP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.CONTEXT_KEY1);
            typeConfig.HasKey(x => x.CONTEXT_KEY2);
            typeConfig.HasKey(x => x.CONTEXT_KEY3);
            typeConfig.HasKey(x => x.CONTEXT_KEY4);
            typeConfig.HasKey(x => x.CONTEXT_KEY5);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvPpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPpAu>("RndvPpAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPpAu> typeConfig)
        {
            // VALUE is hidden, and clients see VALUE_MAIN as VALUE and VALUE_COMPUTED as
            // VALUE_TRANSLATED.
            typeConfig.Ignore((RndvPpAu x) => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

            // RndvPpAuLang is hidden with no replacement, so it does not appear on the exposed
            // type.
            typeConfig.Ignore(x => x.RndvPpAuLang);
        }


    }
}
