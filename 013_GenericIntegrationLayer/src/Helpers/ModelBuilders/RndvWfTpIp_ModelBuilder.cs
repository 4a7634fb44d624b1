/*
 * Describes how the RndvWfTpIp entity appears in an OData model. It fills the ModelBuilderBase
 * hooks to set a composite key and register the "RndvWfTpIp" entity set. It also hides raw
 * properties and exposes their string or split variants under the original names.
 */
using Microsoft.AspNet.OData.Builder;
using Ninject;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
  public class RndvWfTpIp_ModelBuilder : ModelBuilderBase<RndvWfTpIp>
  {
    protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWfTpIp> typeConfig)
    {
      // Each HasKey call adds one more key property, so WF_TP, VERSION, IP and SEQ together form a
      // four-part composite key.
      typeConfig.HasKey(x => x.WF_TP);
      typeConfig.HasKey(x => x.VERSION);
      typeConfig.HasKey(x => x.IP);
      typeConfig.HasKey(x => x.SEQ);
    }

    protected override EntitySetConfiguration<RndvWfTpIp> RegisterEntitySet(ODataModelBuilder builder)
    {
      return builder.EntitySet<RndvWfTpIp>("RndvWfTpIp");
    }

    protected override void IgnoreProperties(EntityTypeConfiguration<RndvWfTpIp> typeConfig)
    {
      // The raw property is ignored before its _STR twin takes the name "INHERIT_AU", so the model
      // never holds two properties with one name; the next pairs follow the same rule.
      typeConfig.Ignore(x => x.INHERIT_AU);
      typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

      typeConfig.Ignore(x => x.IS_PROTECTED);
      typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";

      typeConfig.Ignore(x => x.FREQ_TP);
      typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";

      typeConfig.Ignore(x => x.DSP_TITLE);
      typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
      typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";

      typeConfig.Ignore(x => x.RndvIp);
      typeConfig.Ignore(x => x.RndvWfTp);
      typeConfig.Ignore(x => x.RndvWfTpIpLang);
      typeConfig.Ignore(x => x.EnableHistory);
      typeConfig.Ignore(x => x.TR_SEQ);
      typeConfig.Ignore(x => x.EV_SEQ);
      typeConfig.Ignore(x => x.WHAT);
      typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

      typeConfig.Ignore(x => x.INVERT_FREQ);
    }
  }
}
