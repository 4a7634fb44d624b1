/*
 * Registers RndvPltMtCells in an OData model by overriding ModelBuilderBase's hooks. Nothing is
 * renamed, so apart from the ignored members the entity's properties are published under their own
 * names.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
  public class RndvPltMtCells_ModelBuilder : ModelBuilderBase<RndvPltMtCells>
  {

    protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPltMtCells> typeConfig)
    {
      // The key is composite: PT, VERSION, the X and Y coordinates, and CELL. Because CELL is part
      // of the key, several cells may share one coordinate pair.
      typeConfig.HasKey(x => x.PT);
      typeConfig.HasKey(x => x.VERSION);
      typeConfig.HasKey(x => x.X_COORDINATE);
      typeConfig.HasKey(x => x.Y_COORDINATE);
      typeConfig.HasKey(x => x.CELL);
    }

    protected override EntitySetConfiguration<RndvPltMtCells> RegisterEntitySet(ODataModelBuilder builder)
    {
      return builder.EntitySet<RndvPltMtCells>("RndvPltMtCells");
    }

    protected override void IgnoreProperties(EntityTypeConfiguration<RndvPltMtCells> typeConfig)
    {
      typeConfig.Ignore(x => x.RndvPlt);

      typeConfig.Ignore(x => x.EnableHistory);
      typeConfig.Ignore(x => x.TR_SEQ);
      typeConfig.Ignore(x => x.EV_SEQ);
      typeConfig.Ignore(x => x.WHAT);
      typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
    }

  }
}
