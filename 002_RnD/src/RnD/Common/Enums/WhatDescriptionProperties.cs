/*
 * Property keys an audit record can describe. Each member carries its key text in a
 * DescriptionAttribute, so the enum name and the stored text can differ.
 */
using System.ComponentModel;

namespace RnD.Common.Enums
{
    public enum WhatDescriptionProperties
    {
        /// <summary>
        /// Declaration order sets the underlying values, starting at zero here, so inserting a
        /// member shifts every later value.
        /// </summary>
        [Description("UP_DESCRIPTION")] UpDescription,
        [Description("FEATURE_DESCRIPTION")] FarFeature,
        [Description("TOPIC_DESCRIPTION")] FarTopic,
        [Description("APPLICATION")] FarApplication,
        [Description("base_VERSION")] BaseEntityVersion,
        //InfoCardItems
        [Description("PRICE")] Price,
        [Description("QUANTITY")] Quantity,
        [Description("PRICE_TYPE")] PriceType,
        [Description("OBJECT_TYPE")] ObjectType,
        [Description("PRICE_OBJECT_DESCRIPTION")] PriceObjectDescription
    }
}
