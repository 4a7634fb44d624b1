/*
 * Describes the RndvFrIpAu entity to an ASP.NET OData model by overriding the ModelBuilderBase
 * hooks: a composite key, an entity set, and a property map that hides some members and
 * republishes others under new names.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvFrIpAu_ModelBuilder : ModelBuilderBase<RndvFrIpAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvFrIpAu> typeConfig)
        {
            // Each HasKey call adds one more key property, so together they form a seven-part
            // composite key in call order: FR, FR_VERSION, SEQ, CONTEXT, AU, AUSEQ, IP.
            typeConfig.HasKey(x => x.FR);
            typeConfig.HasKey(x => x.FR_VERSION);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
            typeConfig.HasKey(x => x.IP);
        }

        protected override EntitySetConfiguration<RndvFrIpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvFrIpAu>("RndvFrIpAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvFrIpAu> typeConfig)
        {
            // VALUE is dropped before VALUE_MAIN takes its name, so the model never holds two
            // properties called VALUE; clients see VALUE_MAIN as VALUE and VALUE_COMPUTED as
            // VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.RndvFrIp);
            typeConfig.Ignore(x => x.RndvFrIpAuLang);
        }
    }
}
