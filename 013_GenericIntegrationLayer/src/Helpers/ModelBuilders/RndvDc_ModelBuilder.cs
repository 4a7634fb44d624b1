/*
 * Configures how RndvDc is exposed in an OData model through the ModelBuilderBase hooks: a
 * composite key, an entity set, property renames and removals, and three bound actions.
 * BuildRelatedEntities also runs the RndvDcAu builder against the same ODataModelBuilder, so both
 * types end up in one model.
 */
using System;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RALSATO.Common.Models;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvDc_ModelBuilder : ModelBuilderBase<RndvDc>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvDc> typeConfig)
		{
			// Each HasKey call adds a key part rather than replacing the key, so DC and VERSION
			// together form a composite key, and an OData URL must give both values to address one
			// row.
			typeConfig.HasKey(x => x.DC);
			typeConfig.HasKey(x => x.VERSION);
		}

		protected override EntitySetConfiguration<RndvDc> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvDc>("RndvDc");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvDc> typeConfig)
		{
			// Each raw property is ignored and its _STR counterpart takes its name. Clients
			// therefore see LOG_HS, ALLOW_MODIFY, ACTIVE and AR as the string forms. Removing the
			// original keeps two EDM properties from sharing one name.
			typeConfig.Ignore(x => x.LOG_HS);
			typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
			typeConfig.Ignore(x => x.ALLOW_MODIFY);
			typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
			typeConfig.Ignore(x => x.ACTIVE);
			typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
			typeConfig.Ignore(x => x.AR);
			typeConfig.Property(x => x.AR_STR).Name = "AR";
			typeConfig.Ignore(x => x.DESCRIPTION);
			// DESCRIPTION is published from DESCRIPTION_MAIN, while DESCRIPTION_COMPUTED gets the
			// separate name DESCRIPTION_TRANSLATED so that the two names do not collide.
			typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
			typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
			// Ignored properties are absent from metadata and payloads, so none of these can be
			// selected or expanded through this entity.
			typeConfig.Ignore(x => x.RndvCmDc);
			typeConfig.Ignore(x => x.RndvDcTp);
			typeConfig.Ignore(x => x.RndvEqDc);
			typeConfig.Ignore(x => x.RndvFlTp);
			typeConfig.Ignore(x => x.RndvMtDc);
			typeConfig.Ignore(x => x.RndvScPaDc);
			typeConfig.Ignore(x => x.RndvStDc);
			typeConfig.Ignore(x => x.RndvUs);
			typeConfig.Ignore(x => x.RndvDcAc);
			typeConfig.Ignore(x => x.RndvDcLang);
			typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);
			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
			typeConfig.Ignore(x => x.TRANSFERRED);
		}


		protected override void BuildRelatedEntities(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
		{
			// RndvDcAu is configured on this same builder rather than in a separate model.
			new RndvDcAu_ModelBuilder().BuildModel(builder);
		}


#region Action/Function register section-------------

		protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvDc> typeConfig)
		{
			// Each action is bound to the RndvDc entity type. The parameter names given here must
			// match the keys the controller reads from its action parameters.
			var addAttribute = typeConfig.Action("AddAttribute");
			addAttribute.Parameter<NewAttribute>("newAttribute");
			addAttribute.Returns<NewAttributeResult>();
			var updateAttribute = typeConfig.Action("UpdateAttribute");
			updateAttribute.Parameter<AttributeValue>("attribute");
			updateAttribute.Returns<string>();
			var removeAttribute = typeConfig.Action("RemoveAttribute");
			removeAttribute.Parameter<AttributeToRemove>("attribute");
			removeAttribute.Returns<string>();
		}
#endregion
	}
}
