/*
 * Shapes how the RndvSchEvIi entity appears in the OData model. The overrides give
 * ModelBuilderBase a four-part key and an entity set named "RndvSchEvIi". They also set which
 * properties are exposed: several fields are hidden and their string or main/computed counterparts
 * are published under the hidden names, while other members are dropped outright.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// Model builder registry for RndvSchEvIi.
    /// </summary>
    public class RndvSchEvIi_ModelBuilder : ModelBuilderBase<RndvSchEvIi>
    {
        /// <summary>
        /// Registers the model's entity keys.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSchEvIi> typeConfig)
        {
            // Each HasKey call adds one more property to the key rather than replacing it, so EV,
            // IC, ICNODE and IINODE together form a composite key and an entity is addressed only
            // by all four values.
            typeConfig.HasKey(x => x.EV);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
        }

        /// <summary>
        /// Registers the entity set.
        /// </summary>
        protected override EntitySetConfiguration<RndvSchEvIi> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The string passed here is the entity set name clients use in URLs, so renaming it
            // changes the public route.
            return builder.EntitySet<RndvSchEvIi>("RndvSchEvIi");
        }

        /// <summary>
        /// Removes unwanted properties.
        /// </summary>
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSchEvIi> typeConfig)
        {
            // In each pair, the original property is removed and its _STR counterpart takes over
            // the removed name. For example, clients see IS_PROTECTED carrying IS_PROTECTED_STR's
            // value. Keeping both would leave the model with two properties of one name.
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";

            typeConfig.Ignore(x => x.MANDATORY);
            typeConfig.Property(x => x.MANDATORY_STR).Name = "MANDATORY";

            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";

            typeConfig.Ignore(x => x.DSP_TP);
            typeConfig.Property(x => x.DSP_TP_STR).Name = "DSP_TP";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            typeConfig.Ignore(x => x.COMMENT_REQUIRED);
            typeConfig.Property(x => x.COMMENT_REQUIRED_STR).Name = "COMMENT_REQUIRED";
            
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";

            // For these three fields the _MAIN property takes the plain name and the _COMPUTED one
            // gets a _TRANSLATED suffix. For example, DSP_TITLE_COMPUTED is exposed as
            // DSP_TITLE_TRANSLATED.
            typeConfig.Ignore(x => x.II_SHORT_DESC);
            typeConfig.Property(x => x.II_SHORT_DESC_MAIN).Name = "II_SHORT_DESC";
            typeConfig.Property(x => x.II_SHORT_DESC_COMPUTED).Name = "II_SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.IIVALUE);
            typeConfig.Property(x => x.IIVALUE_MAIN).Name = "IIVALUE";
            typeConfig.Property(x => x.IIVALUE_COMPUTED).Name = "IIVALUE_TRANSLATED";
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";

            // The rest are removed with no renamed substitute, so they are absent from the exposed
            // entity type.
            typeConfig.Ignore(x => x.RndvSchEvIc);
            typeConfig.Ignore(x => x.RndvSchEvIiAc);
            typeConfig.Ignore(x => x.RndvSchEvIiLang);
            typeConfig.Ignore(x => x.RndvSchEv);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.LOOK_UP_PTR_IE);
            typeConfig.Ignore(x => x.WHY);
        }
    }
}
