/*
 * Describes how the RndvWf entity appears in an OData model. It sets a single key, registers the
 * "RndvWf" entity set, and applies the same hide-and-rename scheme as the other builders. Unlike
 * RndvWfTp_ModelBuilder and RndvWfTpIp_ModelBuilder, it also overrides BuildRelatedEntities. That
 * override runs the builders of the related RndvWf entities against the same ODataModelBuilder, so
 * their sets join one model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
  public class RndvWf_ModelBuilder : ModelBuilderBase<RndvWf>
  {
    protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWf> typeConfig)
    {
      // A single HasKey call, so an entity is addressed by WF alone.
      typeConfig.HasKey(x => x.WF);
    }

    protected override EntitySetConfiguration<RndvWf> RegisterEntitySet(ODataModelBuilder builder)
    {
      return builder.EntitySet<RndvWf>("RndvWf");
    }

    protected override void IgnoreProperties(EntityTypeConfiguration<RndvWf> typeConfig)
    {
      typeConfig.Ignore(x => x.ALLOW_MODIFY);
      typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

      typeConfig.Ignore(x => x.ACTIVE);
      typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

      typeConfig.Ignore(x => x.AR);
      typeConfig.Property(x => x.AR_STR).Name = "AR";

      typeConfig.Ignore(x => x.LOG_HS);
      typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

      // WF_TP_SHORT_DESC_MAIN is exposed under the original name and WF_TP_SHORT_DESC_COMPUTED
      // under WF_TP_SHORT_DESC_TRANSLATED. DESCRIPTION below is split the same way.
      typeConfig.Ignore(x => x.WF_TP_SHORT_DESC);
      typeConfig.Property(x => x.WF_TP_SHORT_DESC_MAIN).Name = "WF_TP_SHORT_DESC";
      typeConfig.Property(x => x.WF_TP_SHORT_DESC_COMPUTED).Name = "WF_TP_SHORT_DESC_TRANSLATED";

      typeConfig.Ignore(x => x.DESCRIPTION);
      typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
      typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

      typeConfig.Ignore(x => x.RndvWfAc);
      typeConfig.Ignore(x => x.RndvWfLang);
      typeConfig.Ignore(x => x.EnableHistory);
      typeConfig.Ignore(x => x.TR_SEQ);
      typeConfig.Ignore(x => x.EV_SEQ);
      typeConfig.Ignore(x => x.WHAT);
      typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
    }

    /// <summary>
    /// Each related builder is a new instance handed the same ODataModelBuilder, so every entity
    /// set it registers lands in the model being built here. This includes the RndvWfTp and
    /// RndvWfTpIp sets defined by the builders above.
    /// </summary>
    protected override void BuildRelatedEntities(ODataModelBuilder builder)
    {
      new RndvWfAu_ModelBuilder().BuildModel(builder);
      new RndvWfIc_ModelBuilder().BuildModel(builder);
      new RndvWfIcAu_ModelBuilder().BuildModel(builder);
      new RndvWfIcAu_ModelBuilder().BuildModel(builder);
      new RndvWfIi_ModelBuilder().BuildModel(builder);
      new RndvWfIiFormula_ModelBuilder().BuildModel(builder);
      new RndvWfIiSpreadSheet_ModelBuilder().BuildModel(builder);
      new RndvWfIiSpreadSheetCell_ModelBuilder().BuildModel(builder);
      new RndvWfSc_ModelBuilder().BuildModel(builder);
      new RndvWfTp_ModelBuilder().BuildModel(builder);
      new RndvWfTpAu_ModelBuilder().BuildModel(builder);
      new RndvWfTpIp_ModelBuilder().BuildModel(builder);
      new RndvWfTpIpAu_ModelBuilder().BuildModel(builder);
    }
  }
}
