/*
 * Implements ICreateSpecificationObject with the data for copying a specification: frame number,
 * material value and description, optional type and life cycle, a non-nullable context that
 * defaults to 0, and five context key strings.
 */
using RnD;

namespace RALSATO.Common.Models
{
    public class CopySpecificationArguments : ICreateSpecificationObject
    {
        public string FrameNumber { get; set; }
        public string MaterialValue { get; set; }
        public string MaterialDescription { get; set; }
        public decimal? SpecificationType { get; set; }
        public decimal? LifeCycle { get; set; }
        public decimal Context { get; set; }
        public string ContextKey1 { get; set; }
        public string ContextKey2 { get; set; }
        public string ContextKey3 { get; set; }
        public string ContextKey4 { get; set; }
        public string ContextKey5 { get; set; }
    }
}
