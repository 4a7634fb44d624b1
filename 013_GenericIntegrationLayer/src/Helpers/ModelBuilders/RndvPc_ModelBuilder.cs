/*
 * Describes how RndvPc entities appear in the OData EDM model: keyed by PC alone, exposed as the
 * RndvPc entity set, with navigation and history fields hidden and LOG_HS replaced by its string
 * form. It also registers four related builders into the same ODataModelBuilder and declares one
 * unbound and four bound actions, whose parameter and return types enter the model metadata.
 */
using Microsoft.AspNet.OData.Builder;
using System;
using Microsoft.AspNet.OData;
using System.Web;
using System.Web.Http;
using System.Net.Http;
using System.Net.Http.Formatting;
using RnD.Common.Enums;
using RnD.Model.EF;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using LorriVio.Logger;
using RnD.Common;
using RALSATO.Common.Models;
using Microsoft.OData.Edm;
using RnD.BusinessLayer.Interfaces;
using Ninject;
using System.Xml.XPath;
using System.Security.Principal;
using System.Security.AccessControl;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPc_ModelBuilder : ModelBuilderBase<RndvPc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPc> typeConfig)
        {

            // A single key property, so an entity is addressed by one value, as in RndvPc('X').
            typeConfig.HasKey(x => x.PC);
        }

        protected override EntitySetConfiguration<RndvPc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPc>("RndvPc");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPc> typeConfig)
        {
            // Ignoring LOG_HS first lets LOG_HS_STR take over its name; without the Ignore the
            // model would hold two properties called LOG_HS.
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.RndvContext);
            typeConfig.Ignore(x => x.RndvFmMatPrice);
            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

        }
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Each related builder adds its types to this same builder instance, so all their
            // entity sets end up in one shared model.
            new RndvPcDetails_ModelBuilder().BuildModel(builder);
            new RndvPcGo_ModelBuilder().BuildModel(builder);
            new RndvPcTypes_ModelBuilder().BuildModel(builder);
            new RndvPcAu_ModelBuilder().BuildModel(builder);
        }
        protected override void RegisterUnboundControllerFunctionsAndActions(ODataModelBuilder builder)
        {
            
            // An unbound action is called without an entity key; "arguments" is the property name
            // the JSON request body must carry.
            var createPriceAction = builder.Action("CreatePrice");
            createPriceAction.Parameter<PriceArguments>("arguments");
            createPriceAction.Returns<PriceResponse>();

         
        }

        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvPc> typeConfig)
        {
            // These actions bind to a single RndvPc, so each call targets one keyed entity; the
            // parameter names below are the body property names the controller receives.
            var updatePriceAction = typeConfig.Action("UpdatePrice");
            updatePriceAction.Parameter<UpdatePriceArguments>("arguments");
            updatePriceAction.Returns<String>();

            var addAttributeAction = typeConfig.Action("AddAttribute");
            addAttributeAction.Parameter<NewAttribute>("newAttribute");
            addAttributeAction.Returns<NewAttributeResult>();

            var removeAttribute = typeConfig.Action("RemoveAttribute");
            removeAttribute.Parameter<AttributeToRemove>("attribute");
            removeAttribute.Returns<String>();

            var updateAttribute = typeConfig.Action("UpdateAttribute");
            updateAttribute.Parameter<AttributeValue>("attribute");
            updateAttribute.Returns<String>();


        }
    }

}
