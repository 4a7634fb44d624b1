/*
 * Registers RndvPltIpAu in an OData model the same way as RndvPltAu_ModelBuilder, but with a
 * six-part key, and publishes VALUE_MAIN and VALUE_COMPUTED as VALUE and VALUE_TRANSLATED.
 * RndvPltIp_ModelBuilder creates this builder so that this set is added to its own model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
  public class RndvPltIpAu_ModelBuilder : ModelBuilderBase<RndvPltIpAu>
  {

    protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPltIpAu> typeConfig)
    {
      typeConfig.HasKey(x => x.PT);
      typeConfig.HasKey(x => x.VERSION);
      typeConfig.HasKey(x => x.IP);
      typeConfig.HasKey(x => x.SEQ);
      typeConfig.HasKey(x => x.AU);
      typeConfig.HasKey(x => x.AUSEQ);
    }

    protected override EntitySetConfiguration<RndvPltIpAu> RegisterEntitySet(ODataModelBuilder builder)
    {
      return builder.EntitySet<RndvPltIpAu>("RndvPltIpAu");
    }

    protected override void IgnoreProperties(EntityTypeConfiguration<RndvPltIpAu> typeConfig)
    {
      // VALUE is ignored first so that its name is free for VALUE_MAIN; keeping both would give
      // the type two properties called VALUE.
      typeConfig.Ignore(x => x.VALUE);
      typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
      typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

      typeConfig.Ignore(x => x.RndvPltIp);
      typeConfig.Ignore(x => x.RndvPltIpAuLang);

      typeConfig.Ignore(x => x.EnableHistory);
      typeConfig.Ignore(x => x.TR_SEQ);
      typeConfig.Ignore(x => x.EV_SEQ);
      typeConfig.Ignore(x => x.WHAT);
      typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
    }

  }
}
