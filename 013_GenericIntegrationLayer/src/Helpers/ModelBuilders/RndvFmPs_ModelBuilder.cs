/*
 * Registers the RndvFmPs entity in an OData model with an eight-part key, an entity set named
 * after the class, and a trimmed property list.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    // Model builder class
    public class RndvFmPs_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvFmPs>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvFmPs> typeConfig)
        {
            // The eight HasKey calls build one composite key, so all of RQ through MAT must be
            // given to address a single entity.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.PR);
            typeConfig.HasKey(x => x.HEADER);            
            typeConfig.HasKey(x => x.PR_SEQ);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.MAT);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvFmPs> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvFmPs>(nameof(RnD.Model.EF.RndvFmPs));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvFmPs> typeConfig)
        {
            typeConfig.Ignore(x => x.LOG_HS);
            // LOG_HS is ignored first so that LOG_HS_STR can take over its name, exposing the
            // value as a string.
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvFmPs.LOG_HS);

            // The RndvFmMat member and the history-related members below are left out of the
            // exposed type.
            typeConfig.Ignore(x => x.RndvFmMat);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

    }

}
