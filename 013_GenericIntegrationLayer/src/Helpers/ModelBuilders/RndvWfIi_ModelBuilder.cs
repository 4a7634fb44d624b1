/*
 * Describes how the RndvWfIi entity appears in the OData model: a five-part composite key, an
 * entity set named RndvWfIi, and a property map. The map hides some members and publishes other
 * members under the hidden members' names, plus _TRANSLATED names for three computed variants.
 */
using Microsoft.AspNet.OData.Builder;
using System.Web;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWfIi_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvWfIi>
    {
        /// <summary>
        /// Each HasKey call adds another key property instead of replacing the earlier one, so the
        /// key combines all five. Addressing a single row therefore needs every part, as in
        /// RndvWfIi(WF=…,IC=…,II=…,IINODE=…,ICNODE=…).
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvWfIi> typeConfig)
        {
            typeConfig .HasKey(x => x.WF);
            typeConfig .HasKey(x => x.IC);
            typeConfig .HasKey(x => x.II);
            typeConfig .HasKey(x => x.IINODE);
            typeConfig .HasKey(x => x.ICNODE);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvWfIi> RegisterEntitySet(ODataModelBuilder builder)
        {
            // This string is the entity set name, and so it is the path segment clients request.
            return builder.EntitySet<RnD.Model.EF.RndvWfIi>("RndvWfIi");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvWfIi> typeConfig)
        {
           // For each flag, the original member is ignored and the _STR member takes its name.
           // Clients then see one property per flag under the familiar name, and no two properties
           // claim the same name.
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
           // Text fields expose two members: the _MAIN member under the original name and the
           // _COMPUTED member with a _TRANSLATED suffix. The original member itself stays hidden.
           typeConfig.Ignore(x => x.II_SHORT_DESC);
           typeConfig.Property(x => x.II_SHORT_DESC_MAIN).Name = "II_SHORT_DESC";
           typeConfig.Property(x => x.II_SHORT_DESC_COMPUTED).Name = "II_SHORT_DESC_TRANSLATED";
           typeConfig.Ignore(x => x.IIVALUE);
           typeConfig.Property(x => x.IIVALUE_MAIN).Name = "IIVALUE";
           typeConfig.Property(x => x.IIVALUE_COMPUTED).Name = "IIVALUE_TRANSLATED";
           typeConfig.Ignore(x => x.DSP_TITLE);
           typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
           typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
            // These members are left out of the model entirely, so clients cannot read or query
            // them through this set.
            typeConfig.Ignore(x => x.RndvWf);
            typeConfig.Ignore(x => x.RndvWfIiLang);
            typeConfig.Ignore(x => x.RndvWfIiAc);
            typeConfig.Ignore(x => x.RndvWfIc);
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
