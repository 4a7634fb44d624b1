/*
 * Creates and edits price records and their attributes through a business-object factory passed
 * into each call. Creating a price takes a fresh record from the factory and snapshots it. It then
 * fills the record from the arguments and validates the object type, the priceable object, the
 * context keys and the detail sequences, and finally hands both the edited record and the snapshot
 * to the factory's UpdatePrice. Updating loads the same price twice, edits one load and passes the
 * other as the before state, changing only what the record's modify flags allow. Attribute
 * operations first require the price to be modifiable, then find attributes by sequence within
 * that price.
 */
using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common;
using System.Linq;
using System;
using System.Collections.Generic;

namespace RALSATO.Common.Operations
{
    // RnD.Common.Enums inside the namespace: its EnumExtensions operators, which rewrite enum comparisons, are preferred to System.Linq's.
    using RnD.Common.Enums;
    public class RndvPcOperations : EntityOperations
    {
        #region Insert

        /// <summary>
        /// Every validation failure throws a plain Exception before anything is saved; on success
        /// the record passed to UpdatePrice is returned.
        /// </summary>
        public PriceFullDTO CreatePrice(IEventAwareObjectFactory bof, PriceArguments arguments)
        {
            PriceFullDTO newPrice = bof.Price.CreatePrice();
            // The snapshot is taken before Map, so it holds the factory's defaults and serves as
            // the previous state for UpdatePrice.
            PriceFullDTO copyNewPrice = Copy(newPrice);

            Map(arguments, newPrice);

            // The context's key definitions, which VerifyContextKeys matches to each key by
            // position.
            var contextDetails = bof.Context.GetContextDetails(newPrice.Context.Value, true).ToList();
            // Order matters: index i holds key i+1, matching the Sequence that VerifyContextKeys
            // looks up.
            var contextKeys = new List<string>()
            {
                newPrice.CONTEXT_KEY1, newPrice.CONTEXT_KEY2, newPrice.CONTEXT_KEY3, newPrice.CONTEXT_KEY4,
                newPrice.CONTEXT_KEY5
            };

            if (!IsSupportedObjectType(arguments.OBJECT_TYPE))
            {
                throw new Exception("The given type is not supported!");
            }

            // Looks up the object by the type and short description that Map has just set.
            newPrice.PriceableObjectId =
                bof.Price.GetPriceableObjectId(newPrice.PriceableObjectType, newPrice.PriceableObjectShortDescription);

            // A null id is accepted only for the type "RndvPcGo"; any other type must resolve to
            // an existing object.
            if (newPrice.PriceableObjectId == null && newPrice.PriceableObjectType != "RndvPcGo")
            {
                throw new Exception("The priceable object does not exist!");
            }

            var unsupportedContextKeys = VerifyContextKeys(contextDetails, contextKeys);
            if (unsupportedContextKeys.Count > 0)
            {
                throw new Exception(string.Format("The following context keys are not supported: {0}", String.Join(" ", unsupportedContextKeys)));
            }

            // Rejects duplicate sequences: SEQ values 1, 2, 2 give 2 distinct values against 3
            // entries. The check runs even when the price type later discards the details.
            if (arguments.PriceDetails.Select(x => x.SEQ).Distinct().Count() != arguments.PriceDetails.Count())
            {
                throw new Exception("The sequence is incorrect!");
            }

            // Types above 1 take their amounts from the detail list. Type 0 or 1, including a null
            // PRICE_TYPE that Map turned into 0, uses the single PRICE and an empty detail list.
            if (newPrice.PriceType > 1)
            {
                foreach (var priceDetailsArgument in arguments.PriceDetails)
                {
                    newPrice.PriceDetails.Add(new PriceDetailDTO
                    {
                        ParentId = newPrice.ID.Value,
                        Price = priceDetailsArgument.PRICE,
                        Quantity = priceDetailsArgument.QUANTITY,
                        Sequence = priceDetailsArgument.SEQ
                    });
                }
            }
            else
            {
                newPrice.Price = arguments.PRICE;
                newPrice.PriceDetails = new List<PriceDetailDTO>();
            }

            bof.Price.UpdatePrice(newPrice, copyNewPrice);

            return newPrice;
        }
        #endregion Insert

        #region Update
        public void UpdatePrice(IEventAwareObjectFactory bof, decimal PC, UpdatePriceArguments arguments)
        {
            var newPrice = bof.Price.GetFull(PC, false);
            // A second load of the same price, kept unedited as the before state for UpdatePrice.
            var copyNewPrice = bof.Price.GetFull(PC, false);

            if (newPrice.AllowModify == AllowModify.Yes)
            {
                // A null argument keeps the stored value, so callers send only the fields they
                // change.
                newPrice.Price = arguments.PRICE ?? newPrice.Price;
                newPrice.EffectiveFrom = arguments.EFFECTIVE_FROM ?? newPrice.EffectiveFrom;
                newPrice.EffectiveTill = arguments.EFFECTIVE_TILL ?? newPrice.EffectiveTill;
                newPrice.Discount = arguments.DISCOUNT ?? newPrice.Discount;
                // Details are updated, then added, then removed. Because the add step throws on an
                // existing sequence and removal runs last, removing and re-adding the same
                // sequence in one call fails.
                UpdateExistingPriceDetails(arguments, newPrice);
                AddNewPriceDetails(arguments, newPrice);
                RemovePriceDetails(arguments, newPrice);
            }
            else if (newPrice.IsEffectiveTillEditable)
            {
                // When AllowModify is not Yes, only EffectiveTill may change, and only if the
                // record allows it. Otherwise UpdatePrice is still called, with no fields edited.
                newPrice.EffectiveTill = arguments.EFFECTIVE_TILL ?? newPrice.EffectiveTill;
            }

            bof.Price.UpdatePrice(newPrice, copyNewPrice);
        }

        #endregion Update

        #region Attribute
        /// <summary>
        /// Takes the active header for the short description, binds it to price pc with the given
        /// value, and returns the sequence the factory assigned.
        /// </summary>
        public NewAttributeResult AddAttribute(IEventAwareObjectFactory uow, decimal pc, NewAttribute newAttribute)
        {
            var allowModify = uow.Price.GetFull(pc, false).AllowModify;
            if (allowModify != AllowModify.Yes)
            {
                throw new Exception("This object can not be modified!");
            }

            var attributeHeader = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            attributeHeader.Value = newAttribute.VALUE;
            attributeHeader.ParentId = pc;

            var addedAttribute = uow.PriceAttributes.AssignAttribute(attributeHeader);
            return new NewAttributeResult
            {
                AUSEQ = (decimal)addedAttribute.Sequence,
                VALUE = addedAttribute.Value,
                SHORT_DESC = addedAttribute.ShortDescription
            };
        }

        /// <summary>
        /// Throws if the price cannot be modified and returns false if no attribute under pc has
        /// the given AUSEQ.
        /// </summary>
        public bool UpdateAttribute(IEventAwareObjectFactory uow, decimal pc, AttributeValue attribute)
        {
            var allowModify = uow.Price.GetFull(pc, false).AllowModify;
            if (allowModify != AllowModify.Yes)
            {
                throw new Exception("This object can not be modified!");
            }

            // Both Sequence and ParentId must be present and equal, so headers missing either one
            // never match.
            var attributeToModify = uow.PriceAttributes.GetHeaders(pc).FirstOrDefault(a =>
            a.Sequence.HasValue
            && a.Sequence.Value == attribute.AUSEQ
            && a.ParentId.HasValue
            && a.ParentId.Value == pc);
            if (attributeToModify == null)
            {
                return false;
            }
            attributeToModify.Value = attribute.VALUE;
            uow.PriceAttributes.UpdateAttribute(attributeToModify);

            return true;
        }

        /// <summary>
        /// Uses the same lookup as UpdateAttribute but deletes the match instead of changing its
        /// value.
        /// </summary>
        public bool RemoveAttribute(IEventAwareObjectFactory uow, decimal pc, AttributeToRemove attribute)
        {
            var allowModify = uow.Price.GetFull(pc, false).AllowModify;
            if (allowModify != AllowModify.Yes)
            {
                throw new Exception("This object can not be modified!");
            }

            var attributeToModify = uow.PriceAttributes.GetHeaders(pc).FirstOrDefault(a =>
            a.Sequence.HasValue
            && a.Sequence.Value == attribute.AUSEQ
            && a.ParentId.HasValue
            && a.ParentId.Value == pc);
            if (attributeToModify == null)
            {
                return false;
            }
            uow.PriceAttributes.DeleteAttribute(attributeToModify);

            return true;
        }

        #endregion Attribute

        #region PrivateMethods
        /// <summary>
        /// Each requested sequence removes the first detail that carries it.
        /// </summary>
        private void RemovePriceDetails(UpdatePriceArguments arguments, PriceFullDTO newPrice)
        {
            foreach (var argumentsPriceDetail in arguments.DetailsToRemove)
            {
                var priceDetail =
                    newPrice.PriceDetails.FirstOrDefault(pd => pd.Sequence == argumentsPriceDetail.SEQ);

                newPrice.PriceDetails.Remove(priceDetail);
            }
        }

        /// <summary>
        /// Throws when the sequence already exists, including one added earlier in this same loop.
        /// New details take their ParentId from the loaded price's ID.
        /// </summary>
        private void AddNewPriceDetails(UpdatePriceArguments arguments, PriceFullDTO newPrice)
        {
            foreach (var argumentsPriceDetail in arguments.DetailsToAdd)
            {
                if (newPrice.PriceDetails.FirstOrDefault(pd => pd.Sequence == argumentsPriceDetail.SEQ) != null)
                {
                    throw new Exception("The sequence is incorrect!");
                }
                var priceDetailToAdd = new PriceDetailDTO
                {
                    ParentId = newPrice.ID.Value,
                    Price = argumentsPriceDetail.PRICE,
                    Quantity = argumentsPriceDetail.QUANTITY,
                    Sequence = argumentsPriceDetail.SEQ
                };
                newPrice.PriceDetails.Add(priceDetailToAdd);
            }
        }

        /// <summary>
        /// Sequences with no matching detail are skipped silently, and a null PRICE or QUANTITY
        /// keeps the current value.
        /// </summary>
        private void UpdateExistingPriceDetails(UpdatePriceArguments arguments, PriceFullDTO newPrice)
        {
            foreach (var argumentsPriceDetail in arguments.DetailsToUpdate)
            {
                var priceDetail =
                    newPrice.PriceDetails.FirstOrDefault(pd => pd.Sequence == argumentsPriceDetail.SEQ);
                if (priceDetail != null)
                {
                    priceDetail.Price = argumentsPriceDetail.PRICE ?? priceDetail.Price;
                    priceDetail.Quantity = argumentsPriceDetail.QUANTITY ?? priceDetail.Quantity;
                }
            }
        }

        /// <summary>
        /// Checks slots 1 to 5 against the definition with the same Sequence and returns the
        /// rejected key values in slot order. Empty or null keys are skipped. Example: key "A" in
        /// slot 3 with definitions only for slots 1 and 2 finds no definition and is rejected.
        /// </summary>
        private List<string> VerifyContextKeys(List<ContextKeyDTO> contextDetailKeys, List<string> contextKeys)
        {
            var unsupportedContextKeys = new List<string>();
            for (int sequence = 1; sequence <= 5; sequence++)
            {
                var contextKey = contextKeys[sequence - 1];

                if (!string.IsNullOrEmpty(contextKey))
                {
                    var contextDetailKey = contextDetailKeys.FirstOrDefault(cdk => cdk.Sequence == sequence);
                    // The null-conditional yields null when no definition exists, and the != true
                    // test rejects that case the same as a value missing from the ValueList.
                    var acceptableContextValues = contextDetailKey?.ValueList.Any(v => v.Equals(contextKey));
                    if (acceptableContextValues != true)
                    {
                        unsupportedContextKeys.Add(contextKey);
                        continue;
                    }
                }
            }

            return unsupportedContextKeys;
        }

        /// <summary>
        /// The match is exact and case-sensitive against the listed names.
        /// </summary>
        private bool IsSupportedObjectType(string objectType)
        {
            switch (objectType)
            {
                case "RndvMaterial":
                case "RndvPr":
                case "RndvRt":
                case "RndvPp":
                case "RndvMt":
                case "RndvSt":
                case "RndvPcGo":
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// The short description is written into both description fields, and the context keys are
        /// copied unchecked; CreatePrice validates them afterwards.
        /// </summary>
        private void Map(PriceArguments source, PriceFullDTO destination)
        {
            var relativeDiscountValue = 1;
            destination.PriceableObjectType = source.OBJECT_TYPE;
            destination.PriceableObjectDescription = source.OBJECT_SHORT_DESCRIPTION;
            destination.PriceableObjectShortDescription = source.OBJECT_SHORT_DESCRIPTION;
            destination.EffectiveFrom = source.EFFECTIVE_FROM;
            destination.EffectiveTill = source.EFFECTIVE_TILL;
            destination.PriceType = source.PRICE_TYPE ?? 0;
            // Only a DISCOUNT_RELATIVE of exactly 1 marks the discount as relative; null or any
            // other number gives false.
            destination.IsDiscountRelative = source.DISCOUNT_RELATIVE != null && source.DISCOUNT_RELATIVE == relativeDiscountValue;
            destination.Context = source.CONTEXT;
            destination.CONTEXT_KEY1 = source.CONTEXT_KEY1;
            destination.CONTEXT_KEY2 = source.CONTEXT_KEY2;
            destination.CONTEXT_KEY3 = source.CONTEXT_KEY3;
            destination.CONTEXT_KEY4 = source.CONTEXT_KEY4;
            destination.CONTEXT_KEY5 = source.CONTEXT_KEY5;
            destination.Discount = source.DISCOUNT;

        }

        /// <summary>
        /// Copies the scalar price fields but not the ID or the description fields, and gives the
        /// copy new empty detail and attribute lists instead of the source's.
        /// </summary>
        private PriceFullDTO Copy(PriceFullDTO priceFullDTO)
        {
            PriceFullDTO copy = new PriceFullDTO();
            copy.PriceableObjectType = priceFullDTO.PriceableObjectType;
            copy.PriceableObjectId = priceFullDTO.PriceableObjectId;
            copy.Price = priceFullDTO.Price;
            copy.EffectiveFrom = priceFullDTO.EffectiveFrom;
            copy.EffectiveTill = priceFullDTO.EffectiveTill;
            copy.PriceType = priceFullDTO.PriceType;
            copy.Discount = priceFullDTO.Discount;
            copy.IsDiscountRelative = priceFullDTO.IsDiscountRelative;
            copy.Context = priceFullDTO.Context;
            copy.CONTEXT_KEY1 = priceFullDTO.CONTEXT_KEY1;
            copy.CONTEXT_KEY2 = priceFullDTO.CONTEXT_KEY2;
            copy.CONTEXT_KEY3 = priceFullDTO.CONTEXT_KEY3;
            copy.CONTEXT_KEY4 = priceFullDTO.CONTEXT_KEY4;
            copy.CONTEXT_KEY5 = priceFullDTO.CONTEXT_KEY5;

            copy.PriceDetails = new List<PriceDetailDTO>();
            copy.Attributes = new List<AttributeDTO>();
            return copy;
        }
        #endregion PrivateMethods

    }
}
