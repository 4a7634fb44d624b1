/*
 * Configures RndvDcTpFlTp for the OData model. It is keyed by the pair DC_TP and FL_TP, registered
 * as an entity set named after the type, and its RndvFlTp navigation is hidden.
 */
using GenericIntegrationLayer.Helpers;
using RnD.Common.Enums;
using RnD.Model.EF;
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvDcTpFlTp_ModelBuilder : ModelBuilderBase<RndvDcTpFlTp>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvDcTpFlTp> typeConfig)
        {
            // Both HasKey calls contribute to one composite key, so each DC_TP and FL_TP pairing
            // is a distinct row.
            typeConfig.HasKey(x => x.DC_TP);
            typeConfig.HasKey(x => x.FL_TP);
        }

        protected override EntitySetConfiguration<RndvDcTpFlTp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvDcTpFlTp>(nameof(RndvDcTpFlTp));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvDcTpFlTp> typeConfig)
        {
            // With the navigation ignored, the model holds no link from this set to RndvFlTp.
            typeConfig.Ignore(x => x.RndvFlTp);

        }

        /// <summary>
        /// No related builders are called, so this builder adds only its own set.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {


        }
    }
}
