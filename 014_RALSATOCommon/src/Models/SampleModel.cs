/*
 * Argument shapes for updating sample-related entries and for adding attributes. Three classes
 * implement IEntityWithValue, and every property of the four Update classes carries a
 * CustomizationProperty name.
 */
using System.ComponentModel.DataAnnotations;
using RALSATO.Common.Attributes;

namespace RALSATO.Common.Models
{
    public class UpdateScMeCellArguments : IEntityWithValue
    {
        [CustomizationProperty(Name = "ValueF")]
        public double? VALUE_F { get; set; }

        [CustomizationProperty(Name = "ValueS")]
        public string VALUE_S { get; set; }
    }


    /// <summary>
    /// SHORT_DESC and VALUE are both strings, so numeric attribute values travel as text.
    /// </summary>
    public class NewAttribute
    {
        public string SHORT_DESC { get; set; }
        public string VALUE { get; set; }
    }


    /// <summary>
    /// Adds AUSEQ to the submitted pair. It is a decimal, so an unset AUSEQ reads as 0.
    /// </summary>
    public class NewAttributeResult : NewAttribute
    {
        public decimal AUSEQ { get; set; }
    }

    /// <summary>
    /// The dates are DateTimeOffset?, which keeps the offset and lets null mark an absent date.
    /// </summary>
    public class UpdateScPaArguments : IEntityWithValue
    {
        [CustomizationProperty(Name = "ValueF")]
        public double? VALUE_F { get; set; }

        [CustomizationProperty(Name = "ValueS")]
        public string VALUE_S { get; set; }

        [CustomizationProperty(Name = "Description")]
        public string DESCRIPTION { get; set; }

        [CustomizationProperty(Name = "AssignDate")]
        public System.DateTimeOffset? ASSIGN_DATE { get; set; }

        [CustomizationProperty(Name = "ExecutionStartDate")]
        public System.DateTimeOffset? EXEC_START_DATE { get; set; }
    }

    /// <summary>
    /// Has the same description and dates as UpdateScPaArguments but no value pair, so it does not
    /// implement IEntityWithValue.
    /// </summary>
    public class UpdateScPgArguments
    {
        [CustomizationProperty(Name = "Description")]
        public string DESCRIPTION { get; set; }

        [CustomizationProperty(Name = "AssignDate")]
        public System.DateTimeOffset? ASSIGN_DATE { get; set; }

        [CustomizationProperty(Name = "ExecutionStartDate")]
        public System.DateTimeOffset? EXEC_START_DATE { get; set; }
    }

    /// <summary>
    /// Has the same members and CustomizationProperty names as UpdateScPaArguments, yet the two are
    /// separate types with no shared base.
    /// </summary>
    public class UpdateScMeArguments : IEntityWithValue
    {
        [CustomizationProperty(Name = "ValueF")]
        public double? VALUE_F { get; set; }

        [CustomizationProperty(Name = "ValueS")]
        public string VALUE_S { get; set; }

        [CustomizationProperty(Name = "Description")]
        public string DESCRIPTION { get; set; }

        [CustomizationProperty(Name = "AssignDate")]
        public System.DateTimeOffset? ASSIGN_DATE { get; set; }

        [CustomizationProperty(Name = "ExecutionStartDate")]
        public System.DateTimeOffset? EXEC_START_DATE { get; set; }
    }
}
