/*
 * Registers RndvPltIp in an OData model through ModelBuilderBase's hooks, then builds RndvPltIpAu
 * into the same builder. Enum-typed members are ignored, and their string counterparts are
 * published under the enum members' names. DSP_TITLE is split into a main value and a translated
 * value.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
  public class RndvPltIp_ModelBuilder : ModelBuilderBase<RndvPltIp>
  {

    protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPltIp> typeConfig)
    {
      // The key has four parts; RndvPltIpAu repeats these four and adds AU and AUSEQ.
      typeConfig.HasKey(x => x.PT);
      typeConfig.HasKey(x => x.VERSION);
      typeConfig.HasKey(x => x.IP);
      typeConfig.HasKey(x => x.SEQ);
    }

    protected override EntitySetConfiguration<RndvPltIp> RegisterEntitySet(ODataModelBuilder builder)
    {
      return builder.EntitySet<RndvPltIp>("RndvPltIp");
    }

    protected override void IgnoreProperties(EntityTypeConfiguration<RndvPltIp> typeConfig)
    {
      //Enum translation받기 위해 아래와 같은 코드로 변환
      typeConfig.Ignore(x => x.IS_PROTECTED);
      // Each pair follows one pattern: ignore the member, then give its _STR property the freed
      // name, so clients see the same property names carrying string values.
      typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";

      typeConfig.Ignore(x => x.HIDDEN);
      typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";

      typeConfig.Ignore(x => x.FREQ_TP);
      typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";

      typeConfig.Ignore(x => x.INVERT_FREQ);
      typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ"; 

      typeConfig.Ignore(x => x.INHERIT_AU);
      typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
      
      typeConfig.Ignore(x => x.DSP_TITLE);
      typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
      typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";

      typeConfig.Ignore(x => x.RndvPlt);
      typeConfig.Ignore(x => x.RndvPltIpLang);

      typeConfig.Ignore(x => x.EnableHistory);
      typeConfig.Ignore(x => x.TR_SEQ);
      typeConfig.Ignore(x => x.EV_SEQ);
      typeConfig.Ignore(x => x.WHAT);
      typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
    }

    protected override void BuildRelatedEntities(ODataModelBuilder builder)
    {
      // This is a new builder instance, but it works on the same ODataModelBuilder, so both entity
      // sets end up in one model.
      new RndvPltIpAu_ModelBuilder().BuildModel(builder);
    }


  }
}
