/*
 * Configures RndvPcAu as the OData entity set RndvPcAu, keyed on PC and AUSEQ. Through
 * BuildRelatedEntities it also builds the RndvPcAuLang entity, whose key extends this one with
 * LANG_ID. VALUE is replaced by a main value under the name VALUE and a computed value under
 * VALUE_TRANSLATED.
 */
using RnD.Model.EF;
using System;
using System.Web;
using System.Web.Http;
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPcAu_ModelBuilder : ModelBuilderBase<RndvPcAu>
    {
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
			new RndvPcAuLang_ModelBuilder().BuildModel(builder);
        }

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPcAu> typeConfig)
        {
            typeConfig.HasKey(x => x.PC);
			typeConfig.HasKey(x => x.AUSEQ);
            // History-tracking fields are ignored here, alongside the key setup, rather than in
            // IgnoreProperties.
            typeConfig.Ignore((x => x.EnableHistory));
            typeConfig.Ignore((x => x.TR_SEQ));
            typeConfig.Ignore((x => x.EV_SEQ));
            typeConfig.Ignore((x => x.WHAT));
            typeConfig.Ignore((x => x.WHAT_DESCRIPTION));
        }

        protected override EntitySetConfiguration<RndvPcAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPcAu>("RndvPcAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPcAu> typeConfig)
        {
			typeConfig.Ignore((x => x.VALUE));
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
			typeConfig.Ignore((x => x.EnableHistory));
        }
    }
}
