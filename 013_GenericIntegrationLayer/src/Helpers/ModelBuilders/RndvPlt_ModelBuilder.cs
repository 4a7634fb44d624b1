/*
 * Configures the RndvPlt entity for an OData model in the same way as the other model builders: a
 * composite key of PT and VERSION, the "RndvPlt" entity set, typed flags swapped for string twins
 * under the original names, and main/translated text pairs. BuildRelatedEntities passes the shared
 * ODataModelBuilder on to four child builders, so their entity sets land in the same model.
 */
using RnD.Model.EF;
using RnD.Common.Enums;

using System.ComponentModel.DataAnnotations.Schema;

using Microsoft.AspNet.OData.Builder;
using Ninject;



namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPlt_ModelBuilder : ModelBuilderBase<RndvPlt>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPlt> typeConfig)
        {
            // HasKey adds one property to the key on each call, so PT and VERSION form a composite
            // key; two rows may share a PT if their VERSION differs.
            typeConfig.HasKey(x => x.PT);
            typeConfig.HasKey(x => x.VERSION);
        }

        protected override EntitySetConfiguration<RndvPlt> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPlt>("RndvPlt");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPlt> typeConfig)
        {

            // Each typed flag is hidden and its _STR twin takes the original name; this list
            // includes INHERIT_AU and TRANSFERRED, which the RndvPl builder does not have.
            typeConfig.Ignore((RndvPlt x) => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

            typeConfig.Ignore((RndvPlt x) => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore((RndvPlt x) => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            typeConfig.Ignore((RndvPlt x) => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";

            typeConfig.Ignore((RndvPlt x) => x.ALLOW_ANY_IP);
            typeConfig.Property(x => x.ALLOW_ANY_IP_STR).Name = "ALLOW_ANY_IP";
            
            typeConfig.Ignore((RndvPlt x) => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore((RndvPlt x) => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";

            // The description field is SHORT_DESC here, not PT_SHORT_DESC as in RndvPl, so it is
            // exposed as SHORT_DESC and SHORT_DESC_TRANSLATED.
            typeConfig.Ignore((RndvPlt x) => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

            typeConfig.Ignore((RndvPlt x) => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            // RndvPltAu, RndvPltIp, RndvPltMtCells and RndvPltWell are dropped from this type,
            // even though BuildRelatedEntities registers types with the same names as their own
            // entity sets.
            typeConfig.Ignore(x => x.RndvSs);
            typeConfig.Ignore(x => x.RndvPltLang);
            typeConfig.Ignore(x => x.RndvLc);
            typeConfig.Ignore(x => x.RndvPl);
            typeConfig.Ignore(x => x.RndvPltAc);
            typeConfig.Ignore(x => x.RndvPltAu);
            typeConfig.Ignore(x => x.RndvPltIp);
            typeConfig.Ignore(x => x.RndvPltMtCells);
            typeConfig.Ignore(x => x.RndvPltWell);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // All four child builders receive this builder instance, so their types join the same
            // model as RndvPlt.
            new RndvPltAu_ModelBuilder().BuildModel(builder);

            new RndvPltIp_ModelBuilder().BuildModel(builder);

            new RndvPltMtCells_ModelBuilder().BuildModel(builder);

            new RndvPltWell_ModelBuilder().BuildModel(builder);

        }
        
    }
}
