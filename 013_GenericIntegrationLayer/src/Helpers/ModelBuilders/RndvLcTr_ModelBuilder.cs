/*
 * Describes to the ASP.NET OData model builder how RndvLcTr rows are exposed: a five-part key, the
 * entity set name, and which members are hidden or renamed. The three overrides replace protected
 * methods of ModelBuilderBase, and each one changes the configuration object it is handed.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.Net.Http;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
   public class RndvLcTr_ModelBuilder : ModelBuilderBase<RndvLcTr>
   {
      protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLcTr> typeConfig)
      {
         // Each HasKey call adds one more key property, so these five together form a composite
         // key, and a row is addressed only by supplying all five values.
         typeConfig.HasKey(x => x.LC);
         typeConfig.HasKey(x => x.VERSION);
         typeConfig.HasKey(x => x.SS_FROM);
         typeConfig.HasKey(x => x.SS_TO);
         typeConfig.HasKey(x => x.TR_NO);
      }
      protected override EntitySetConfiguration<RndvLcTr> RegisterEntitySet(ODataModelBuilder builder)
      {
         // The string given here becomes the entity set name in the service's URLs and metadata.
         return builder.EntitySet<RndvLcTr>("RndvLcTr");
      }
      protected override void IgnoreProperties(EntityTypeConfiguration<RndvLcTr> typeConfig)
      {
         // Each raw member is ignored before its _STR counterpart is given its name, so that the
         // model never holds two properties with the same name.
         typeConfig.Ignore(x => x.SIGNOFF_REQUIRED);
         typeConfig.Property(x => x.SIGNOFF_REQUIRED_STR).Name = "SIGNOFF_REQUIRED";
         typeConfig.Ignore(x => x.SIGN_REQUIRED);
         typeConfig.Property(x => x.SIGN_REQUIRED_STR).Name = "SIGN_REQUIRED";
         typeConfig.Ignore(x => x.NOTIF_REQUIRED);
         typeConfig.Property(x => x.NOTIF_REQUIRED_STR).Name = "NOTIF_REQUIRED";
         typeConfig.Ignore(x => x.TR_ONLYMANUAL);
         typeConfig.Property(x => x.TR_ONLYMANUAL_STR).Name = "TR_ONLYMANUAL";
         typeConfig.Ignore(x => x.DELAY_UNIT);
         typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";
         typeConfig.Ignore(x => x.COMMENT_REQUIRED);
         typeConfig.Property(x => x.COMMENT_REQUIRED_STR).Name = "COMMENT_REQUIRED";
         typeConfig.Ignore(x => x.STOP_FURTHER_EVAL);
         typeConfig.Property(x => x.STOP_FURTHER_EVAL_STR).Name = "STOP_FURTHER_EVAL";
         typeConfig.Ignore(x => x.RndvLc);
         typeConfig.Ignore(x => x.RndvLcAfs);
         typeConfig.Ignore(x => x.RndvLcFas);
         typeConfig.Ignore(x => x.StatusToDef);
         typeConfig.Ignore(x => x.StatusFromDef);
         typeConfig.Ignore(x => x.EnableHistory);
         typeConfig.Ignore(x => x.TR_SEQ);
         typeConfig.Ignore(x => x.EV_SEQ);
         typeConfig.Ignore(x => x.WHAT);
         typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
      }
   }
}
