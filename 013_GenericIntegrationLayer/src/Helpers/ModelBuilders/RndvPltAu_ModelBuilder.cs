/*
 * Registers the RndvPltAu entity in an OData model by overriding ModelBuilderBase's hooks: it sets
 * a composite key, names the entity set, and reshapes the property list so VALUE_MAIN and
 * VALUE_COMPUTED are published as VALUE and VALUE_TRANSLATED.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
  public class RndvPltAu_ModelBuilder : ModelBuilderBase<RndvPltAu>
  {

    protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPltAu> typeConfig)
    {
      // Each HasKey call adds one more property to the key, so PT, VERSION, AU and AUSEQ together
      // identify a row.
      typeConfig.HasKey(x => x.PT);
      typeConfig.HasKey(x => x.VERSION);
      typeConfig.HasKey(x => x.AU);
      typeConfig.HasKey(x => x.AUSEQ);
    }

    protected override EntitySetConfiguration<RndvPltAu> RegisterEntitySet(ODataModelBuilder builder)
    {
      return builder.EntitySet<RndvPltAu>("RndvPltAu");
    }

    protected override void IgnoreProperties(EntityTypeConfiguration<RndvPltAu> typeConfig)
    {
      typeConfig.Ignore(x => x.VALUE);
      typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
      typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

      typeConfig.Ignore(x => x.RndvPlt);
      typeConfig.Ignore(x => x.RndvPltAuLang);

      typeConfig.Ignore(x => x.EnableHistory);
      typeConfig.Ignore(x => x.TR_SEQ);
      typeConfig.Ignore(x => x.EV_SEQ);
      typeConfig.Ignore(x => x.WHAT);
      typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
    }

  }
}
