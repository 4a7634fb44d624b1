namespace RnD.Common.Interfaces
{
    /// <summary>
    /// An contract for the BaseDTO class. The contract ensures definition for properties
    /// that can be converted to doubles, strings and also are formatted with a certain unit
    /// </summary>
    public interface IHasValues: IBaseDTO, IHasUnitAndFormat
    {
        /// <summary>
        /// The numeric value
        /// </summary>
        double? ValueF { get; set; }
        /// <summary>
        /// The string value
        /// </summary>
        string ValueS { get; set; }
    }

    /// <summary>
    /// An contract for the IInfoFieldEntity. The contract ensures definition for properties
    /// that can be converted to doubles, strings and also are formatted with a certain unit
    /// </summary>
    public interface IHasValueF
    {
        /// <summary>
        /// The numeric value
        /// </summary>
        double? VALUE_F { get; set; }
    }

    /// <summary>
    /// An contract for the IInfoField and also the IHasValues interfaces, offers the possibility to define
    /// the Format and the Unit of the implementor. This interface was defined because the another one that
    /// (IHasValues) cannot be applied on the languageView entity IInfoFieldLanguageEntity as this entity has different
    /// definition in terms of the property VALUE_F and VALUE_S
    /// </summary>
    public interface IHasUnitAndFormat
    {
        /// <summary>
        /// the Format of the field
        /// </summary>
        string Format { get; set; }
        /// <summary>
        /// the Unit of the field
        /// </summary>
        string Unit { get; set; }
    }
}
