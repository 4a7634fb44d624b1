/*
 * Configures the OData model for RndvCy with a key of CY and VERSION, an entity set named RndvCy,
 * and a reshaped property list. Several flags are hidden, and their _STR counterparts are exposed
 * under the original names. Each text field is replaced by a main version under its own name, plus
 * a computed version with a _TRANSLATED suffix. Navigation and bookkeeping members are left out.
 * Builders for related entities are run against the same model builder.
 */
using LorriVio.RALSATO.Common;
using RnD.Common.Enums;
using GenericIntegrationLayer.Helpers;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCy_ModelBuilder : ModelBuilderBase<RndvCy>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvCy> typeConfig)
        {
            // CY and VERSION together form the composite key.
            typeConfig.HasKey(x => x.CY);
			typeConfig.HasKey(x => x.VERSION);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvCy>  RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvCy>("RndvCy");
        }

        protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvCy> typeConfig)
        {
            // The flags use one pattern: hide the original property, then give its _STR
            // counterpart the original name, so clients see IS_TEMPLATE carrying the value of
            // IS_TEMPLATE_STR. Hiding first keeps two properties from sharing one name.
            typeConfig.Ignore(x => x.IS_TEMPLATE);
			typeConfig.Property(x => x.IS_TEMPLATE_STR).Name = nameof(RndvCy.IS_TEMPLATE);
			typeConfig.Ignore(x => x.SORT_BY_X);
			typeConfig.Property(x => x.SORT_BY_X_STR).Name = nameof(RndvCy.SORT_BY_X);
			typeConfig.Ignore(x => x.INHERIT_AU);
			typeConfig.Property(x => x.INHERIT_AU_STR).Name = nameof(RndvCy.INHERIT_AU);
			typeConfig.Ignore(x => x.LOG_HS);
			typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvCy.LOG_HS);
			typeConfig.Ignore(x => x.ALLOW_MODIFY);
			typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = nameof(RndvCy.ALLOW_MODIFY);
			typeConfig.Ignore(x => x.ACTIVE);
			typeConfig.Property(x => x.ACTIVE_STR).Name = nameof(RndvCy.ACTIVE);
			typeConfig.Ignore(x => x.AR);
			typeConfig.Property(x => x.AR_STR).Name = nameof(RndvCy.AR);
			typeConfig.Ignore(x => x.TRANSFERRED);
			typeConfig.Property(x => x.TRANSFERRED_STR).Name = nameof(RndvCy.TRANSFERRED);
			// Text fields use a three-step pattern. SHORT_DESC is hidden, SHORT_DESC_MAIN takes
			// the name SHORT_DESC, and SHORT_DESC_COMPUTED is exposed as SHORT_DESC_TRANSLATED.
			typeConfig.Ignore(x => x.SHORT_DESC);
			typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = nameof(RndvCy.SHORT_DESC);
			typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = $"{nameof(RndvCy.SHORT_DESC)}_TRANSLATED";
			typeConfig.Ignore(x => x.DESCRIPTION);
			typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = nameof(RndvCy.DESCRIPTION);
			typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = $"{nameof(RndvCy.DESCRIPTION)}_TRANSLATED";
			// The seven VALID_SQC_RULE fields, numbered 1 to 7, use the same pattern, which gives
			// for example VALID_SQC_RULE1 and VALID_SQC_RULE1_TRANSLATED.
			typeConfig.Ignore(x => x.VALID_SQC_RULE1);
			typeConfig.Property(x => x.VALID_SQC_RULE1_MAIN).Name = nameof(RndvCy.VALID_SQC_RULE1);
			typeConfig.Property(x => x.VALID_SQC_RULE1_COMPUTED).Name = $"{nameof(RndvCy.VALID_SQC_RULE1)}_TRANSLATED";
			typeConfig.Ignore(x => x.VALID_SQC_RULE2);
			typeConfig.Property(x => x.VALID_SQC_RULE2_MAIN).Name = nameof(RndvCy.VALID_SQC_RULE2);
			typeConfig.Property(x => x.VALID_SQC_RULE2_COMPUTED).Name = $"{nameof(RndvCy.VALID_SQC_RULE2)}_TRANSLATED";
			typeConfig.Ignore(x => x.VALID_SQC_RULE3);
			typeConfig.Property(x => x.VALID_SQC_RULE3_MAIN).Name = nameof(RndvCy.VALID_SQC_RULE3);
			typeConfig.Property(x => x.VALID_SQC_RULE3_COMPUTED).Name = $"{nameof(RndvCy.VALID_SQC_RULE3)}_TRANSLATED";
			typeConfig.Ignore(x => x.VALID_SQC_RULE4);
			typeConfig.Property(x => x.VALID_SQC_RULE4_MAIN).Name = nameof(RndvCy.VALID_SQC_RULE4);
			typeConfig.Property(x => x.VALID_SQC_RULE4_COMPUTED).Name = $"{nameof(RndvCy.VALID_SQC_RULE4)}_TRANSLATED";
			typeConfig.Ignore(x => x.VALID_SQC_RULE5);
			typeConfig.Property(x => x.VALID_SQC_RULE5_MAIN).Name = nameof(RndvCy.VALID_SQC_RULE5);
			typeConfig.Property(x => x.VALID_SQC_RULE5_COMPUTED).Name = $"{nameof(RndvCy.VALID_SQC_RULE5)}_TRANSLATED";
			typeConfig.Ignore(x => x.VALID_SQC_RULE6);
			typeConfig.Property(x => x.VALID_SQC_RULE6_MAIN).Name = nameof(RndvCy.VALID_SQC_RULE6);
			typeConfig.Property(x => x.VALID_SQC_RULE6_COMPUTED).Name = $"{nameof(RndvCy.VALID_SQC_RULE6)}_TRANSLATED";
			typeConfig.Ignore(x => x.VALID_SQC_RULE7);
			typeConfig.Property(x => x.VALID_SQC_RULE7_MAIN).Name = nameof(RndvCy.VALID_SQC_RULE7);
			typeConfig.Property(x => x.VALID_SQC_RULE7_COMPUTED).Name = $"{nameof(RndvCy.VALID_SQC_RULE7)}_TRANSLATED";
					// Navigation properties to other entities are left out of this type's model.
					typeConfig.Ignore(x => x.RndvCyAc);
			typeConfig.Ignore(x => x.RndvSs);
			typeConfig.Ignore(x => x.RndvChs);
			typeConfig.Ignore(x => x.RndvCyAc);
			typeConfig.Ignore(x => x.RndvCyLang);
			typeConfig.Ignore(x => x.RndvLc);
			typeConfig.Ignore(x => x.RndvPrCy);
			// The same five members are also hidden by the RndvCompAl and RndvCompAu builders.
			typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);
			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
						}

        /// <summary>
        /// Runs the builders for RndvContext, RndvCyAu and RndvCyStyle against the same
        /// ODataModelBuilder, so their configuration goes into the one model along with RndvCy.
        /// </summary>
        protected override void  BuildRelatedEntities(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            new RndvContext_ModelBuilder().BuildModel(builder);
            new RndvCyAu_ModelBuilder().BuildModel(builder);
			new RndvCyStyle_ModelBuilder().BuildModel(builder);
        }


    }
}
