/*
 * Registers the RndvCh entity in an OData model, and through BuildRelatedEntities also the
 * RndvChAu and RndvChDpPa sets on the same builder. Most of the work is renaming. For each
 * flag-like field the raw property is ignored and its _STR counterpart takes the original name.
 * For each text field the raw property is ignored, its _MAIN counterpart takes the original name,
 * and its _COMPUTED counterpart is exposed with a _TRANSLATED suffix. Related-object members and
 * several other fields are left out entirely.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCh_ModelBuilder : ModelBuilderBase<RndvCh>
	{
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvCh> typeConfig)
        {
            // CH alone is the key here, while the RndvChAu and RndvChDpPa builders key on CH plus
            // further fields.
            typeConfig.HasKey(x => x.CH);

        }

        protected override EntitySetConfiguration<RndvCh> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvCh>("RndvCh");
		}

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvCh> typeConfig)
        {
            // The same pair of steps repeats for LOG_HS, ALLOW_MODIFY, ACTIVE, AR, OBJECT and
            // SORT_BY_X: ignore the raw property, then give its _STR counterpart the raw name.
            // Ignoring first keeps two properties from sharing one name.
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvCh.LOG_HS);
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = nameof(RndvCh.ALLOW_MODIFY);
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = nameof(RndvCh.ACTIVE);
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = nameof(RndvCh.AR);
            typeConfig.Ignore(x => x.OBJECT);
            typeConfig.Property(x => x.OBJECT_STR).Name = nameof(RndvCh.OBJECT);
            typeConfig.Ignore(x => x.SORT_BY_X);
            typeConfig.Property(x => x.SORT_BY_X_STR).Name = nameof(RndvCh.SORT_BY_X);
            // Text fields get a three-way split: the raw DESCRIPTION is hidden, DESCRIPTION_MAIN
            // is served as DESCRIPTION, and DESCRIPTION_COMPUTED is served as
            // DESCRIPTION_TRANSLATED. The seven VALID_SQC_RULE fields and OBJ_SHORT_DESC follow
            // the same pattern.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = nameof(RndvCh.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            typeConfig.Ignore(x => x.VALID_SQC_RULE1);
            typeConfig.Property(x => x.VALID_SQC_RULE1_MAIN).Name = nameof(RndvCh.VALID_SQC_RULE1);
            typeConfig.Property(x => x.VALID_SQC_RULE1_COMPUTED).Name = "VALID_SQC_RULE1_TRANSLATED";
            typeConfig.Ignore(x => x.VALID_SQC_RULE2);
            typeConfig.Property(x => x.VALID_SQC_RULE2_MAIN).Name = nameof(RndvCh.VALID_SQC_RULE2);
            typeConfig.Property(x => x.VALID_SQC_RULE2_COMPUTED).Name = "VALID_SQC_RULE2_TRANSLATED";
            typeConfig.Ignore(x => x.VALID_SQC_RULE3);
            typeConfig.Property(x => x.VALID_SQC_RULE3_MAIN).Name = nameof(RndvCh.VALID_SQC_RULE3);
            typeConfig.Property(x => x.VALID_SQC_RULE3_COMPUTED).Name = "VALID_SQC_RULE3_TRANSLATED";
            typeConfig.Ignore(x => x.VALID_SQC_RULE4);
            typeConfig.Property(x => x.VALID_SQC_RULE4_MAIN).Name = nameof(RndvCh.VALID_SQC_RULE4);
            typeConfig.Property(x => x.VALID_SQC_RULE4_COMPUTED).Name = "VALID_SQC_RULE4_TRANSLATED";
            typeConfig.Ignore(x => x.VALID_SQC_RULE5);
            typeConfig.Property(x => x.VALID_SQC_RULE5_MAIN).Name = nameof(RndvCh.VALID_SQC_RULE5);
            typeConfig.Property(x => x.VALID_SQC_RULE5_COMPUTED).Name = "VALID_SQC_RULE5_TRANSLATED";
            typeConfig.Ignore(x => x.VALID_SQC_RULE6);
            typeConfig.Property(x => x.VALID_SQC_RULE6_MAIN).Name = nameof(RndvCh.VALID_SQC_RULE6);
            typeConfig.Property(x => x.VALID_SQC_RULE6_COMPUTED).Name = "VALID_SQC_RULE6_TRANSLATED";
            typeConfig.Ignore(x => x.VALID_SQC_RULE7);
            typeConfig.Property(x => x.VALID_SQC_RULE7_MAIN).Name = nameof(RndvCh.VALID_SQC_RULE7);
            typeConfig.Property(x => x.VALID_SQC_RULE7_COMPUTED).Name = "VALID_SQC_RULE7_TRANSLATED";
            typeConfig.Ignore(x => x.OBJ_SHORT_DESC);
            typeConfig.Property(x => x.OBJ_SHORT_DESC_MAIN).Name = nameof(RndvCh.OBJ_SHORT_DESC);
            typeConfig.Property(x => x.OBJ_SHORT_DESC_COMPUTED).Name = "OBJ_SHORT_DESC_TRANSLATED";
            // The related-object members, plus the fields from EnableHistory to WHAT_DESCRIPTION,
            // are kept off the model.
            typeConfig.Ignore(x => x.RndvChAc);
            typeConfig.Ignore(x => x.RndvChLang);
            typeConfig.Ignore(x => x.RndvCy);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Builds the child entities into the same builder, so a model started from RndvCh also
            // holds the RndvChAu and RndvChDpPa sets.
            new RndvChAu_ModelBuilder().BuildModel(builder);
            new RndvChDpPa_ModelBuilder().BuildModel(builder);
        }
    }
}
