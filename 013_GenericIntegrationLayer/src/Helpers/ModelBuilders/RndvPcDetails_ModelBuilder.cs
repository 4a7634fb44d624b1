/*
 * Publishes RndvPcDetails as the OData entity set RndvPcDetails with a composite key of PC and
 * SEQ, leaving out its history-tracking fields.
 */
using RnD.Model.EF;
using System;
using System.Web;
using System.Web.Http;
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPcDetails_ModelBuilder : ModelBuilderBase<RndvPcDetails>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPcDetails> typeConfig)
        {
            // HasKey is called once per key property, so both values are needed to address one
            // row.
            typeConfig.HasKey(x => x.PC);
			typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvPcDetails> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPcDetails>("RndvPcDetails");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPcDetails> typeConfig)
        {
            typeConfig.Ignore((x => x.EnableHistory));
            typeConfig.Ignore((x => x.TR_SEQ));
            typeConfig.Ignore((x => x.EV_SEQ));
            typeConfig.Ignore((x => x.WHAT));
            typeConfig.Ignore((x => x.WHAT_DESCRIPTION));
        }

        /// <summary>
        /// Overridden with an empty body, so this builder adds no related entity sets to the model.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
        }
    }
}
