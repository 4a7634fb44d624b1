/*
 * Configures the OData view of RndvComp, keyed by CP and VERSION. Several properties are swapped
 * for alternate versions that take over the original names, so clients see string flags and the
 * chosen description text. History fields and two navigations are hidden. Building this entity
 * also triggers the builders for five related types on the same model builder.
 */
using GenericIntegrationLayer.Helpers;
using RnD.Common.Enums;
using RnD.Model.EF;
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvComp_ModelBuilder : ModelBuilderBase<RndvComp>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvComp> typeConfig)
        {
            // Two HasKey calls give a composite key of CP plus VERSION.
            typeConfig.HasKey(x => x.CP);
            typeConfig.HasKey(x => x.VERSION);

        }
        
        protected override EntitySetConfiguration<RndvComp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvComp>(nameof(RndvComp));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvComp> typeConfig)
        {

            // Each flag pair is swapped in the same way: the original property is ignored and its
            // _STR counterpart is renamed to the original name. A client reading ACTIVE therefore
            // gets the value of ACTIVE_STR. Ignoring the original keeps two properties from
            // carrying the same name in the model.
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = nameof(RndvComp.ACTIVE);
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = nameof(RndvComp.ALLOW_MODIFY);
            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = nameof(RndvComp.TRANSFERRED);
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvComp.LOG_HS);

            // Descriptions are exposed under two names each. SHORT_DESC_MAIN takes the plain name
            // SHORT_DESC, and SHORT_DESC_COMPUTED appears as SHORT_DESC_TRANSLATED. DESCRIPTION
            // follows the same pattern.
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = nameof(RndvComp.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = nameof(RndvComp.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            // These history and bookkeeping fields and the RndvCompLang and RndvEnIiComp
            // navigations stay out of the exposed entity.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.RndvCompLang);
            typeConfig.Ignore(x => x.RndvEnIiComp);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Each child builder receives the same builder, so the Al, Syn, Gr, Au and Fn
            // configurations join this model. RndvCompSyn in turn builds RndvSyn.
            new RndvCompAl_ModelBuilder().BuildModel(builder);

            new RndvCompSyn_ModelBuilder().BuildModel(builder);

            new RndvCompGr_ModelBuilder().BuildModel(builder);

            new RndvCompAu_ModelBuilder().BuildModel(builder);

            new RndvCompFn_ModelBuilder().BuildModel(builder);


        }

    }
}
