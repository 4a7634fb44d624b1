/*
 * Registers RndvPcAuLang as the OData entity set RndvPcAuLang with a three-part key and hides its
 * helper members. RndvPcAu_ModelBuilder builds it as a related entity of RndvPcAu.
 */
using RnD.Model.EF;
using System;
using System.Web;
using System.Web.Http;
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPcAuLang_ModelBuilder : ModelBuilderBase<RndvPcAuLang>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPcAuLang> typeConfig)
        {
            // PC, AUSEQ and LANG_ID together form the key, so a single row is addressed by all
            // three values.
            typeConfig.HasKey(x => x.PC);
			typeConfig.HasKey(x => x.AUSEQ);
			typeConfig.HasKey(x => x.LANG_ID);
        }

        protected override EntitySetConfiguration<RndvPcAuLang> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPcAuLang>("RndvPcAuLang");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPcAuLang> typeConfig)
        {
            typeConfig.Ignore((x => x.ParentEntity));
            typeConfig.Ignore((x => x.LanguageId));
            typeConfig.Ignore((x => x.LanguageValue));
        }
    }
}
