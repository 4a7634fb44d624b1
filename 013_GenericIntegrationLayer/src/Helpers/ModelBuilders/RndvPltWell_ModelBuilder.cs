/*
 * Registers RndvPltWell in an OData model through ModelBuilderBase's hooks. It is keyed by PT,
 * VERSION and an X/Y coordinate pair, and FIXED_POSITION is published as its string form under the
 * original name.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
  public class RndvPltWell_ModelBuilder : ModelBuilderBase<RndvPltWell>
  {
    protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPltWell> typeConfig)
    {
      typeConfig.HasKey(x => x.PT);
      typeConfig.HasKey(x => x.VERSION);
      typeConfig.HasKey(x => x.X_COORDINATE);
      // Unlike RndvPltMtCells, this key has no CELL part, so each coordinate pair appears at most
      // once per PT and VERSION.
      typeConfig.HasKey(x => x.Y_COORDINATE);
    }

    protected override EntitySetConfiguration<RndvPltWell> RegisterEntitySet(ODataModelBuilder builder)
    {
      return builder.EntitySet<RndvPltWell>("RndvPltWell");
    }

    protected override void IgnoreProperties(EntityTypeConfiguration<RndvPltWell> typeConfig)
    {
      //Enum translation받기 위해 아래와 같은 코드로 변환
      typeConfig.Ignore(x => x.FIXED_POSITION);
      // FIXED_POSITION_STR can take this name only because FIXED_POSITION was ignored on the line
      // above, so the published name stays the same for clients.
      typeConfig.Property(x => x.FIXED_POSITION_STR).Name = "FIXED_POSITION";


      typeConfig.Ignore(x => x.RndvPlt);
      typeConfig.Ignore(x => x.RndvPltMtCells);


      typeConfig.Ignore(x => x.EnableHistory);
      typeConfig.Ignore(x => x.TR_SEQ);
      typeConfig.Ignore(x => x.EV_SEQ);
      typeConfig.Ignore(x => x.WHAT);
      typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
    }

  }
}
