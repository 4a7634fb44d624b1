using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Describes data types of info fields as well as information about its visulisation and validation
    /// </summary>
    public enum DataType
    {
        /// <summary>
        /// Undefined
        /// </summary>
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// Any Character
        /// </summary>
        [Description("A")]
        AnyCharacter = 1,
        /// <summary>
        /// Date Type
        /// </summary>
        [Description("D")]
        DateType = 2,
        /// <summary>
        /// Time Type
        /// </summary>
        [Description("M")]
        TimeType = 3,
        /// <summary>
        /// Integer Type
        /// </summary>
        [Description("I")]
        IntegerType = 4,
        /// <summary>
        /// Float Type
        /// </summary>
        [Description("F")]
        FloatType = 5,
        /// <summary>
        /// Password Type
        /// </summary>
        [Description("P")]
        PasswordType = 6,
        /// <summary>
        /// Template Document type
        /// </summary>
        [Description("T")]
        TemplateType = 7,
        /// <summary>
        /// RDLC Report Document
        /// </summary>
        [Description("B")]
        DocumentBlobType = 8,
        /// <summary>
        /// Formula Workbench Type
        /// </summary>
        [Description("W")]
        FormulaWorkbenchType = 9,
        /// <summary>
        /// R based report doc
        /// </summary>
        [Description("R")]
        R = 10,
        /// <summary>
        /// U based report doc
        /// </summary>
        [Description("U")]
        U = 11,

        // A data type the business layer (016) names that has no stored code here.
        /// <summary>
        /// Object
        /// </summary>
        Object,
        DateTime
    }
}
