/*
 * Configures how the RndvMt entity appears in an OData model. It registers a composite key and an
 * entity set named RndvMt. Raw properties are hidden in favour of string or main/computed
 * counterparts that are published under the original names, and navigation and history fields are
 * dropped. The overrides are hooks of ModelBuilderBase. BuildRelatedEntities runs the builders for
 * seven related entity types against the same ODataModelBuilder, so all of them end up in one
 * model.
 */
using RnD.Common.Enums;
using RnD.Model.EF;
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.Http;
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvMt_ModelBuilder : ModelBuilderBase<RndvMt>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMt> typeConfig)
        {
            // Each HasKey call adds a property to the key, so MT and VERSION together form a
            // composite key, and addressing one row needs both values.
            typeConfig.HasKey(x => x.MT);
			typeConfig.HasKey(x => x.VERSION);
        }

        protected override EntitySetConfiguration<RndvMt> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMt>("RndvMt");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMt> typeConfig)
        {
			// The pairs below follow one pattern: the original property is ignored first so its
			// name is free, then its _STR counterpart is exposed under that name. For example,
			// clients see IS_TEMPLATE carrying the string form.
			typeConfig.Ignore((x => x.IS_TEMPLATE));
            typeConfig.Property(x => x.IS_TEMPLATE_STR).Name = "IS_TEMPLATE";
			typeConfig.Ignore((x => x.ME_RESULT_EDITABLE));
            typeConfig.Property(x => x.ME_RESULT_EDITABLE_STR).Name = "ME_RESULT_EDITABLE";
			typeConfig.Ignore((x => x.INHERIT_AU));
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
			typeConfig.Ignore((x => x.CALIBRATION));
            typeConfig.Property(x => x.CALIBRATION_STR).Name = "CALIBRATION";
			typeConfig.Ignore((x => x.AUTORECALC));
            typeConfig.Property(x => x.AUTORECALC_STR).Name = "AUTORECALC";
			typeConfig.Ignore((x => x.CONFIRM_COMPLETE));
            typeConfig.Property(x => x.CONFIRM_COMPLETE_STR).Name = "CONFIRM_COMPLETE";
			typeConfig.Ignore((x => x.AUTO_CREATE_CELLS));
            typeConfig.Property(x => x.AUTO_CREATE_CELLS_STR).Name = "AUTO_CREATE_CELLS";
			typeConfig.Ignore((x => x.DEF_VAL_TP));
            typeConfig.Property(x => x.DEF_VAL_TP_STR).Name = "DEF_VAL_TP";
			typeConfig.Ignore((x => x.LOG_HS));
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
			typeConfig.Ignore((x => x.ALLOW_MODIFY));
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
			typeConfig.Ignore((x => x.ACTIVE));
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
			typeConfig.Ignore((x => x.AR));
            typeConfig.Property(x => x.AR_STR).Name = "AR";
			typeConfig.Ignore((x => x.TRANSFERRED));
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";
			// Description and short description are each split in two: the _MAIN value takes the
			// original name, and the _COMPUTED value is published with a _TRANSLATED suffix.
			typeConfig.Ignore((x => x.DESCRIPTION));
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
			typeConfig.Ignore((x => x.SHORT_DESC));
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
			// These navigation collections are left out of the entity type, and none of them has a
			// builder in BuildRelatedEntities.
			typeConfig.Ignore((x => x.RndvScMe));
			typeConfig.Ignore((x => x.RndvMtAc));
			typeConfig.Ignore((x => x.RndvPrMt));
			typeConfig.Ignore((x => x.RndvMtLang));
            // History-tracking fields are not exposed in the model.
            typeConfig.Ignore((x => x.EnableHistory));
            typeConfig.Ignore((x => x.TR_SEQ));
            typeConfig.Ignore((x => x.EV_SEQ));
            typeConfig.Ignore((x => x.WHAT));
            typeConfig.Ignore((x => x.WHAT_DESCRIPTION));
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvMtAu_ModelBuilder().BuildModel(builder);
			new RndvMtCm_ModelBuilder().BuildModel(builder);
			new RndvMtDc_ModelBuilder().BuildModel(builder);
			new RndvMtCell_ModelBuilder().BuildModel(builder);
			new RndvMtCellList_ModelBuilder().BuildModel(builder);
			new RndvMtEqTp_ModelBuilder().BuildModel(builder);
			new RndvMtMr_ModelBuilder().BuildModel(builder);
        }
    }
}
