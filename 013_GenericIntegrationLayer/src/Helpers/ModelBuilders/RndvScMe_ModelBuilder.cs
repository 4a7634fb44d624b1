/*
 * Defines how RndvScMe entities appear in the OData model: their key, their entity set, which
 * members are exposed and under which names, two related entity models, and the operations bound
 * to a single entity. Each method overrides a ModelBuilderBase hook and writes only into the
 * configuration or ODataModelBuilder it is given, so that builder is the only state the methods
 * share.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvScMe_ModelBuilder : ModelBuilderBase<RndvScMe>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScMe> typeConfig)
        {
            // Each HasKey call adds a property to the key rather than replacing it, so the key is
            // a composite of all seven members. A request that addresses one entity must supply
            // every one of them.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.ME);

            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.MENODE);
        }

        protected override EntitySetConfiguration<RndvScMe> RegisterEntitySet(ODataModelBuilder builder)
        {
            // This string is the entity set name and the URL segment that clients use. It must not
            // clash with a set that the builders called in BuildRelatedEntities register on the
            // same builder.
            return builder.EntitySet<RndvScMe>("RndvScMe");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScMe> typeConfig)
        {
            //class fields and properties
            typeConfig.Ignore(x => x.ME_RESULT_EDITABLE);
            // The same pattern repeats below. The raw member is ignored and its string-typed
            // counterpart is published under the raw member's name, so clients see one
            // ME_RESULT_EDITABLE property holding the string form. Ignoring the raw member first
            // keeps two properties with the same name out of the model.
            typeConfig.Property(x => x.ME_RESULT_EDITABLE_STR).Name = nameof(RndvScMe.ME_RESULT_EDITABLE);

            typeConfig.Ignore(x => x.MANUALLY_ENTERED);
            typeConfig.Property(x => x.MANUALLY_ENTERED_STR).Name = nameof(RndvScMe.MANUALLY_ENTERED);

            typeConfig.Ignore(x => x.ALLOW_ADD);
            typeConfig.Property(x => x.ALLOW_ADD_STR).Name = nameof(RndvScMe.ALLOW_ADD);

            typeConfig.Ignore(x => x.MANUALLY_ADDED);
            typeConfig.Property(x => x.MANUALLY_ADDED_STR).Name = nameof(RndvScMe.MANUALLY_ADDED);

            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = nameof(RndvScMe.DELAY_UNIT);

            typeConfig.Ignore(x => x.CALIBRATION);
            typeConfig.Property(x => x.CALIBRATION_STR).Name = nameof(RndvScMe.CALIBRATION);

            typeConfig.Ignore(x => x.CONFIRM_COMPLETE);
            typeConfig.Property(x => x.CONFIRM_COMPLETE_STR).Name = nameof(RndvScMe.CONFIRM_COMPLETE);

            typeConfig.Ignore(x => x.AUTORECALC);
            typeConfig.Property(x => x.AUTORECALC_STR).Name = nameof(RndvScMe.AUTORECALC);

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvScMe.LOG_HS);

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = nameof(RndvScMe.ALLOW_MODIFY);

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = nameof(RndvScMe.ACTIVE);

            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = nameof(RndvScMe.AR);

            typeConfig.Ignore(x => x.DESCRIPTION);
            // Translatable text is exposed twice: the MAIN value under the plain name and the
            // COMPUTED value under a _TRANSLATED name, for example DESCRIPTION and
            // DESCRIPTION_TRANSLATED.
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = nameof(RndvScMe.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_MAIN).Name = nameof(RndvScMe.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";

            typeConfig.Ignore(x => x.ME_SHORT_DESC);
            typeConfig.Property(x => x.ME_SHORT_DESC_MAIN).Name = nameof(RndvScMe.ME_SHORT_DESC);
            typeConfig.Property(x => x.ME_SHORT_DESC_COMPUTED).Name = "ME_SHORT_DESC_TRANSLATED";

            //navigation properties
            typeConfig.Ignore(x => x.RndvEqInt);
            // Ignoring these members keeps related entities out of this entity's shape, so clients
            // cannot expand them from it.
            typeConfig.Ignore(x => x.RndvEqCt);
            typeConfig.Ignore(x => x.RndvSc);
            typeConfig.Ignore(x => x.RndvScMeAc);
            typeConfig.Ignore(x => x.RndvMt);
            typeConfig.Ignore(x => x.RndvScPa);
            typeConfig.Ignore(x => x.RndvUs);
            typeConfig.Ignore(x => x.RndvScMeLang);
            typeConfig.Ignore(x => x.RndvRScMe);
            typeConfig.Ignore(x => x.NodeNumber);


            // These members stay on the CLR type but are left out of the model, so they are not
            // serialized and cannot be used in queries.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.AR);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // The related models are built into the same builder, so their types and entity sets
            // end up in the one model it produces.
            new RndvScMeCell_ModelBuilder().BuildModel(builder);
            new RndvScMeAu_ModelBuilder().BuildModel(builder);
        }

        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvScMe> typeConfig)
        {
          
            //NextStatus functions & actions
           
            var getNextAvailableStatuses = typeConfig.Function("GetNextAvailableStatuses");
            // This is declared as a Function, so under OData rules it has no side effects and is
            // called with GET on a single entity. The actions below are invoked with POST.
            getNextAvailableStatuses.Returns<List<RALSATO.Models.NextStatus>>();

            var update = typeConfig.Action("Update");
            // The name "arguments" is the JSON property that the request body must use. The same
            // applies to each parameter name below.
            update.Parameter<RALSATO.Common.Models.UpdateScMeArguments>("arguments");
            update.Returns<string>();

            var changeStatus = typeConfig.Action("ChangeStatus");
            // There is no Returns call, so this action is declared as returning nothing.
            changeStatus.Parameter<RALSATO.Models.NextStatus>("nextStatus");


            //Attribute Value functions & actions
            var addAttribute = typeConfig.Action("AddAttribute");
            addAttribute.Parameter<RALSATO.Common.Models.NewAttribute>("newAttribute");
            addAttribute.Returns<RALSATO.Common.Models.NewAttributeResult>();

            var updateAttribute = typeConfig.Action("UpdateAttribute");
            updateAttribute.Parameter<RALSATO.Common.Models.AttributeValue>("attribute");
            updateAttribute.Returns<string>();

            var removeAttribute = typeConfig.Action("RemoveAttribute");
            removeAttribute.Parameter<RALSATO.Common.Models.AttributeToRemove>("attribute");
            removeAttribute.Returns<string>();
        }
    }
}
