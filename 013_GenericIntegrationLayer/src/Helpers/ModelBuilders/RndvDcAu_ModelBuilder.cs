/*
 * Configures RndvDcAu for the OData model with a four-part composite key and its own entity set.
 * The stored VALUE is replaced by VALUE_MAIN under the same name, and VALUE_COMPUTED is exposed as
 * VALUE_TRANSLATED. The language navigation and history fields are hidden, and no related builders
 * are invoked.
 */
using GenericIntegrationLayer.Helpers;
using RnD.Common.Enums;
using RnD.Model.EF;
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvDcAu_ModelBuilder : ModelBuilderBase<RndvDcAu>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvDcAu> typeConfig)
        {
            // HasKey calls add up, so a row is identified by DC, VERSION, AU and AUSEQ together.
            // AUSEQ lets the same AU occur more than once for one DC and VERSION.
            typeConfig.HasKey(x => x.DC);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvDcAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvDcAu>(nameof(RndvDcAu));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvDcAu> typeConfig)
        {
            // Ignoring VALUE first frees its name for VALUE_MAIN, so clients reading VALUE get the
            // VALUE_MAIN content.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = nameof(RndvDcAu.VALUE);
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvDcAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

        }

        /// <summary>
        /// Left empty, so building RndvDcAu adds only its own entity set to the model.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {


        }

    }
}
