/*
 * Turns a bill-of-material explosion request into the business layer's explosion parameters, runs
 * the explosion through the factory's Belmebex BillOfMaterialExplosion service, and maps the
 * returned item tree back into result arguments. BomExplosion is the only public entry point. It
 * maps the input, calls Explode, then hands the root item to a recursive mapper that rebuilds the
 * same hierarchy of Items in the result type. The class keeps no state, so each call stands alone
 * and the steps always run in this order.
 */
using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial;
using RnD.BusinessLayer.Interfaces.Model;
using System.Collections.Generic;
using IEventAwareObjectFactory = RnD.BusinessLayer.Interfaces.Factory.IEventAwareObjectFactory;

namespace RALSATO.Common.Operations
{
    public class BomExplosionOperations
    {
        public BomExplosionResultArgument BomExplosion(IEventAwareObjectFactory uow, BomExplosionArgument argument)
        {
            BillOfMaterialExplosionParametersDTO parameter = GetExplosionParametersFromInput(argument);
            // The strategy argument is the default of an interface type, so null is passed. The
            // last argument is a fixed false. How Explode treats either is decided by the service,
            // not here.
            BillOfMaterialExplosionItemDTO result = (uow).Belmebex.BillOfMaterialExplosion.Explode(parameter, default(IBoMExplosionQuantityCalculationStrategy), false);
            return GetResultFromExplosion(result);
        }

        /// <summary>
        /// Copies one explosion item into a result argument, then calls itself for each child, so
        /// the result tree has the same shape and order as the explosion tree. For example, a root
        /// with two children, each having one child, gives a root whose Items holds two entries,
        /// each with one entry in its own Items. SP and SP_Version are read through .Value with no
        /// HasValue check, so every item in the tree must carry both.
        /// </summary>
        private BomExplosionResultArgument GetResultFromExplosion(BillOfMaterialExplosionItemDTO argument)
        {
            BomExplosionResultArgument bomExplosionResult = new BomExplosionResultArgument();

            bomExplosionResult.SP = argument.SP.Value;
            bomExplosionResult.SP_VERSION = argument.SP_Version.Value;
            bomExplosionResult.MATERIAL_VALUE = argument.MaterialValue;
            bomExplosionResult.COMPONENT_MATERIAL_VALUE = argument.ComponentMaterialValue;
            bomExplosionResult.COMPONENT_DESCRIPTION = argument.ComponentDescription;
            bomExplosionResult.QUANTITY = argument.Quantity;
            bomExplosionResult.MAX_QTY = argument.MaximumQuantity;
            bomExplosionResult.MIN_QTY = argument.MinimumQuantity;
            bomExplosionResult.ItemNumber = argument.ItemNumber;
            bomExplosionResult.Location = argument.ComponentLocation;
            bomExplosionResult.COMPONENT_LOCATION_SHORT_DESC = argument.ComponentLocationShortDescription;
            bomExplosionResult.COMPONENT_UNIQUE_ID = argument.ComponentUniqueId;
            bomExplosionResult.COMPONENT_SP = argument.ComponentSp;
            // Unlike SP_Version above, a missing component version is turned into zero instead of
            // being read directly. An item with no ComponentSpVersion gets 0m, and one with 3
            // keeps 3.
            bomExplosionResult.COMPONENT_VERSION = argument.ComponentSpVersion.HasValue ? argument.ComponentSpVersion.Value : decimal.Zero;
            bomExplosionResult.CONV_FACTOR = argument.ConversionFactor;
            bomExplosionResult.FORMAT = argument.Format;
            bomExplosionResult.Unit = argument.Unit;
            bomExplosionResult.TO_UNIT = argument.ToUnit;
            bomExplosionResult.YIELD = argument.Yield;
            bomExplosionResult.Alternative = argument.Alternative;
            bomExplosionResult.BomLevel = argument.BomLevel;
            bomExplosionResult.Path = argument.Path;
            bomExplosionResult.IsRecursive = argument.IsRecursive;


            bomExplosionResult.CODE = argument.Code;
            bomExplosionResult.CALCULATION_FLAG = argument.CalculationFlag;
            bomExplosionResult.BULK_MATERIAL = argument.BulkMaterial ;
            bomExplosionResult.BOM_ITEM_TYPE = argument.BomItemType;
            bomExplosionResult.BomUsage = argument.BomUsage;
            bomExplosionResult.BomLevel = argument.BomLevel;
            bomExplosionResult.ASSEMBLY_SCRAP = argument.AssemblyScrap;
            bomExplosionResult.ALTERNATIVE_PRIORITY = argument.AlternativePriority;
            bomExplosionResult.ALTERNATIVE_GROUP = argument.AlternativeGroup;
            bomExplosionResult.COMPONENT_SCRAP = argument.ComponentScrap;
            bomExplosionResult.COMPONENT_SP_STYPE = argument.ComponentSpSType;
            bomExplosionResult.ENABLE_UNIT_EDITING = argument.EnableUnitEditing;
            bomExplosionResult.ExplosionError = argument.ExplosionError;
            bomExplosionResult.FIXED_QUANTITY = argument.FixedQuantity;
            bomExplosionResult.ImageLink = argument.ImageLink;
            bomExplosionResult.ISSUE_LOCATION = argument.IssueLocation;
            bomExplosionResult.ITEM_CATEGORY = argument.ItemCategory;
            bomExplosionResult.LEAD_TIME_OFFSET = argument.LeadTimeOffset;
            bomExplosionResult.MAKE_UP = argument.MakeUp;
            bomExplosionResult.OPERATIONAL_STEP = argument.OperationalStep;
            bomExplosionResult.RELEVANCY_TO_COSTING = argument.RelevencyToCosting;
            bomExplosionResult.QuantityFormat = argument.QuantityFormat;
            bomExplosionResult.StringQuantity = argument.StringQuantity;
            bomExplosionResult.STRING_CONVERSION_QUANTITY = argument.StringConversionQuantity;
            bomExplosionResult.STRING_MAXIMUM_QUANTITY = argument.StringMaximumQuantity;
            bomExplosionResult.STRING_MINIMUM_QUANTITY = argument.StringMinimumQuantity;
            bomExplosionResult.CONVERSION_QUANTITY = argument.ConversionQuantity;
            bomExplosionResult.STRING_CONVERSION_FACTOR = argument.StringConversionFactor;
            // A fresh list is created even for leaf items, so callers always get an empty Items
            // list rather than null. The loop needs argument.Items itself to be non-null.
            bomExplosionResult.Items = new List<BomExplosionResultArgument>();
            foreach (var item in argument.Items)
            {
                BomExplosionResultArgument explosionResult = GetResultFromExplosion(item);
                bomExplosionResult.Items.Add(explosionResult);
            }
            return bomExplosionResult;
        }

        /// <summary>
        /// Only these nine request fields reach the parameter object. Every other member of
        /// BillOfMaterialExplosionParametersDTO keeps its default value.
        /// </summary>
        private BillOfMaterialExplosionParametersDTO GetExplosionParametersFromInput(BomExplosionArgument argument)
        {
            BillOfMaterialExplosionParametersDTO parameters = new BillOfMaterialExplosionParametersDTO();
            parameters.SP = argument.SP;
            parameters.SP_Version = argument.SP_VERSION;
            parameters.Unit = argument.Unit;
            parameters.Location = argument.Location;
            parameters.ItemNumber = argument.ItemNumber;
            parameters.BomUsage = argument.BomUsage;
            parameters.BaseQuantity = argument.BaseQuantity;
            parameters.Alternative = argument.Alternative;
            parameters.ExplosionDate = argument.ExplosionDate;

            return parameters;
        }
    }
}
