/*
 * Describes the RndvPref OData entity, keyed by PREF_TP, PREF_NAME and SEQ. It also adds one
 * service-level function that is not bound to any entity set.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common;
using RnD.Common.Attributes;
using RnD.Common.Enums;
using RnD.Model.EF;
using RnD.Security;
using System;



namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPref_ModelBuilder : ModelBuilderBase<RndvPref>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPref> typeConfig)
        {
            typeConfig.HasKey(x => x.PREF_TP);
            typeConfig.HasKey(x => x.PREF_NAME);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvPref> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPref>("RndvPref");
        }

        protected override void RegisterUnboundControllerFunctionsAndActions(ODataModelBuilder builder)
        {
            // This is declared with Function rather than Action, so OData clients call it with GET
            // at the service root. It returns a single string and is qualified in metadata by the
            // Default namespace.
            var actionGetDefaultSystemFormat = builder.Function("GetDefaultSystemFormat");
            actionGetDefaultSystemFormat.Returns<String>();
            actionGetDefaultSystemFormat.Namespace = "Default";
        }
    }
}
