/*
 * Configures how the RndvPl entity appears in an OData model: it keys the entity on PL, exposes it
 * as the "RndvPl" entity set, republishes several fields under their original names with string or
 * main/translated values, and hides the other listed members. The overrides are hooks called
 * through ModelBuilderBase, and BuildRelatedEntities hands the same ODataModelBuilder to three
 * more builders so that their types join one model.
 */
using RnD.Model.EF;
using RnD.Common.Enums;

using System.ComponentModel.DataAnnotations.Schema;

using Microsoft.AspNet.OData.Builder;
using Ninject;



namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPl_ModelBuilder : ModelBuilderBase<RndvPl>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPl> typeConfig)
        {
            // PL is the only key property, so each RndvPl entity is addressed by its PL value
            // alone.
            typeConfig.HasKey(x => x.PL);
        }

        protected override EntitySetConfiguration<RndvPl> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPl>("RndvPl");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPl> typeConfig)
        {

            // Each Ignore/Property pair hides the typed member and publishes its _STR twin under
            // the original name, so clients see COMPLETE but get the string value; without the
            // Ignore, two properties would carry the name COMPLETE.
            typeConfig.Ignore((RndvPl x) => x.COMPLETE);
            typeConfig.Property(x => x.COMPLETE_STR).Name = "COMPLETE";            
            
            typeConfig.Ignore((RndvPl x) => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore((RndvPl x) => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore((RndvPl x) => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            
            typeConfig.Ignore((RndvPl x) => x.ALLOW_ANY_IP);
            typeConfig.Property(x => x.ALLOW_ANY_IP_STR).Name = "ALLOW_ANY_IP";

            typeConfig.Ignore((RndvPl x) => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";

            // Text fields are split in two: the _MAIN value takes the plain name and the _COMPUTED
            // value gets a _TRANSLATED suffix, giving PT_SHORT_DESC and PT_SHORT_DESC_TRANSLATED
            // here.
            typeConfig.Ignore((RndvPl x) => x.PT_SHORT_DESC);
            typeConfig.Property(x => x.PT_SHORT_DESC_MAIN).Name = "PT_SHORT_DESC";
            typeConfig.Property(x => x.PT_SHORT_DESC_COMPUTED).Name = "PT_SHORT_DESC_TRANSLATED";
            
            typeConfig.Ignore((RndvPl x) => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            // These members are left out of the exposed type with no replacement.
            typeConfig.Ignore(x => x.RndvPlAc);
            typeConfig.Ignore(x => x.RndvSs);
            typeConfig.Ignore(x => x.RndvPlLang);
            typeConfig.Ignore(x => x.RndvLc);
            typeConfig.Ignore(x => x.RndvRqPl);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Each child builder gets this same builder instance, so RndvPlAu, RndvPlIc and
            // RndvPlSc are registered in the model built here.
            new RndvPlAu_ModelBuilder().BuildModel(builder);

            new RndvPlIc_ModelBuilder().BuildModel(builder);

            new RndvPlSc_ModelBuilder().BuildModel(builder);

        }
        
    }
}
