/*
 * Registers RndvLcType with the OData model under the single key LCTYPE, names its entity set, and
 * hides the members it does not expose.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.Net.Http;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
   public class RndvLcType_ModelBuilder : ModelBuilderBase<RndvLcType>
   {
      protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLcType> typeConfig)
      {
         typeConfig.HasKey(x => x.LCTYPE);
      }
      protected override EntitySetConfiguration<RndvLcType> RegisterEntitySet(ODataModelBuilder builder)
      {
         return builder.EntitySet<RndvLcType>("RndvLcType");
      }
      protected override void IgnoreProperties(EntityTypeConfiguration<RndvLcType> typeConfig)
      {
         typeConfig.Ignore(x => x.RndvLcLcType);
         // As with RndvLcTr, the raw TRANSFERRED is dropped so that its string form can be
         // published under that name without a clash.
         typeConfig.Ignore(x => x.TRANSFERRED);
         typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";
      }
   }
}
