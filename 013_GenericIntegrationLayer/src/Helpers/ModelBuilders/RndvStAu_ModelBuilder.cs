/*
 * Describes how RndvStAu is exposed in an OData model by overriding three ModelBuilderBase hooks,
 * which supply a four-part key, the entity set name and the properties to hide or rename.
 */
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStAu_ModelBuilder : ModelBuilderBase<RndvStAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStAu> typeConfig)
        {
            // Each HasKey call adds one more property to a composite key, so an entity is
            // addressed by all four values, ST, VERSION, AU and AUSEQ.
            typeConfig.HasKey(x => x.ST);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvStAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvStAu>("RndvStAu");
        }


        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStAu> typeConfig)
        {

            // VALUE is removed so that VALUE_MAIN can be published under its name without two
            // properties sharing it.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
         
            typeConfig.Ignore(x => x.RndvSt);
            typeConfig.Ignore(x => x.RndvStAuLang);
            typeConfig.Ignore(x => x.RndvPtCellStAu);
            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

        }


    }
}
