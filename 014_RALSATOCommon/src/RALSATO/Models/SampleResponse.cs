/*
 * Holds the creation result for a sample; GetSampleResponse fills SC from the sample ID and
 * SC_VALUE from its code mask.
 */
using RALSATO.Models;

namespace RALSATO.Models
{
    public class SampleResponse
    {
        public decimal SC { get; set; }
        public string SC_VALUE { get; set; }
    }
}
