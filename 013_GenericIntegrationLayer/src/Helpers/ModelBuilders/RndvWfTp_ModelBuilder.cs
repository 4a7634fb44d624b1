/*
 * Describes how the RndvWfTp entity appears in an OData model. It sets a two-part key and
 * registers the "RndvWfTp" entity set. Several raw properties are replaced by string variants
 * under the original names, and text fields are split into a main and a translated property.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders 
{
  public class RndvWfTp_ModelBuilder : ModelBuilderBase<RndvWfTp>
  {
    protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWfTp> typeConfig)
    {
      // Both HasKey calls add to the key, so an entity is addressed by WF_TP together with
      // WF_TP_VERSION.
      typeConfig.HasKey(x => x.WF_TP);
      typeConfig.HasKey(x => x.WF_TP_VERSION);
    }

    protected override EntitySetConfiguration<RndvWfTp> RegisterEntitySet(ODataModelBuilder builder)
    {
      return builder.EntitySet<RndvWfTp>("RndvWfTp");
    }

    protected override void IgnoreProperties(EntityTypeConfiguration<RndvWfTp> typeConfig)
    {
      typeConfig.Ignore(x => x.ALLOW_MODIFY);
      typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

      typeConfig.Ignore(x => x.ACTIVE);
      typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

      typeConfig.Ignore(x => x.INHERIT_AU);
      typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

      typeConfig.Ignore(x => x.AR);
      typeConfig.Property(x => x.AR_STR).Name = "AR";

      typeConfig.Ignore(x => x.LOG_HS);
      typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

      // SHORT_DESC is split in two: SHORT_DESC_MAIN takes the original name and
      // SHORT_DESC_COMPUTED is exposed as SHORT_DESC_TRANSLATED. DESCRIPTION below is handled the
      // same way.
      typeConfig.Ignore(x => x.SHORT_DESC);
      typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
      typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

      typeConfig.Ignore(x => x.DESCRIPTION);
      typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
      typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

      // These members are left out of the model with no renamed replacement.
      typeConfig.Ignore(x => x.RndvWf);
      typeConfig.Ignore(x => x.RndvWfTpAc);
      typeConfig.Ignore(x => x.RndvWfTpLang);
      typeConfig.Ignore(x => x.EnableHistory);
      typeConfig.Ignore(x => x.TR_SEQ);
      typeConfig.Ignore(x => x.EV_SEQ);
      typeConfig.Ignore(x => x.WHAT);
      typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
    }
  }
}
