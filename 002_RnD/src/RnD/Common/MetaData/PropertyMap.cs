namespace RnD.Common.MetaData
{
    /// <summary>
    /// Holds the information to map one property to another
    /// </summary>
    public class PropertyMap
    {
        /// <summary>
        /// Both ends are resolved once, so each Map call is a single get and a single set with no
        /// name lookup.
        /// </summary>
        private readonly PropertyMetaData mPropFrom;
        private readonly PropertyMetaData mPropTo;

        public PropertyMap(PropertyMetaData propFrom, PropertyMetaData propTo)
        {
            this.mPropFrom = propFrom;
            this.mPropTo = propTo;
        }

        /// <summary>
        /// This is used to map values from our from type to our to type.
        /// </summary>
        /// <param name="objFrom">The object we are mapping FROM</param>
        /// <param name="objTo">The object we are mapping TO</param>
        public void Map(object objFrom, object objTo)
        {
            // The value is passed on unconverted. The target member must accept the source's
            // runtime type, or the emitted cast throws.
            object value = this.mPropFrom.GetValue(objFrom);
            this.mPropTo.SetValue(objTo, value);
        }
    }
}
