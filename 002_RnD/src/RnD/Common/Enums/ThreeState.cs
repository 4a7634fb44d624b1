using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
	/// <summary>
	/// Undefined is first and so is 0. The Description codes "0", "1" and "2" do not equal the
	/// member numbers; No is 1 but is coded "0".
	/// </summary>
	[YAXEnumDefaultValueAttribute(ThreeState.Undefined)]
	public enum ThreeState
	{
		[Description("")]
		Undefined,
        /// <summary>
        /// Not set: the same value as Undefined.
        /// </summary>
        [Description("")]
        NotSet = Undefined,
        [Description("0")]
        No,
        [Description("1")]
        Yes,
        [Description("2")]
        NotSpecified,
        /// <summary>
        /// The assignment state of a test plan item that the event manager (011) restores from its
        /// project rather than from the user's selection.
        /// </summary>
        FromProject,
        /// <summary>
        /// Default: the same value as Undefined.
        /// </summary>
        [Description("")]
        Default = Undefined
    }
}
