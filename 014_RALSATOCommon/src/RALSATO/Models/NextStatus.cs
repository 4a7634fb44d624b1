/*
 * Holds one possible status transition: the source and target status, the target's name, class,
 * style strings and color bytes, whether a comment is required along with the comment, and the
 * life cycle ID, version and description. It has no logic.
 */
using RnD.Common.Enums;

namespace RALSATO.Models
{
    public class NextStatus
    {
        public NullableBool CommentRequired { get; set; }
        public string Comment { get; set; }
        public string StatusToClass { get; set; }
        public string StatusToSsStyle2 { get; set; }
        public string StatusToSsStyle1 { get; set; }
        public byte[] StatusToColor { get; set; }
        public string StatusToName { get; set; }
        public decimal? StatusTo { get; set; }
        public decimal? StatusFrom { get; set; }
        public string LifeCycleDescription { get; set; }
        public decimal? LifeCycleVersion { get; set; }
        public decimal? LifeCycleID { get; set; }
    }
}
