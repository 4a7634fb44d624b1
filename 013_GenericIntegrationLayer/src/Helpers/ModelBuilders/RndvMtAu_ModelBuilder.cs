/*
 * Configures the RndvMtAu entity for the OData model with a four-part key and an entity set of the
 * same name. It also prunes the property list, replacing VALUE by its main and computed forms and
 * hiding navigations and internal fields.
 */
using RnD.Model.EF;
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// RndvMtAu Model Builder Class 
    /// </summary>
    public class RndvMtAu_ModelBuilder : ModelBuilderBase<RndvMtAu>
    {
        #region Methodes
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtAu> typeConfig)
        {
            // Each HasKey call adds to the key, so MT, VERSION, AU and AUSEQ together form a
            // composite key; all four are needed to address one row.
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvMtAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMtAu>("RndvMtAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMtAu> typeConfig)
        {
            typeConfig.Ignore(x => x.VALUE);
            // VALUE_MAIN takes the freed VALUE name and VALUE_COMPUTED is exposed as
            // VALUE_TRANSLATED.
            var val = typeConfig.Property(x => x.VALUE_MAIN);
            val.Name = "VALUE";
            val = typeConfig.Property(x => x.VALUE_COMPUTED);
            val.Name = "VALUE_TRANSLATED";
            // The navigations to the parent RndvMt and to its language rows are left out, so they
            // cannot be expanded from this set.
            typeConfig.Ignore(x => x.RndvMt);
            typeConfig.Ignore(x => x.RndvMtAuLang);

            // Internal system parameters
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        #endregion
    }
}
