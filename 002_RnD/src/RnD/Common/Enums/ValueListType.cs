using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
	[YAXEnumDefaultValueAttribute(ValueListType.Undefined)]
	public enum ValueListType
	{
		/// <summary>
		/// Undefined is coded as a single space, not an empty string, and is separate from None
		/// ("N").
		/// </summary>
		[Description(" ")]
		Undefined,

		[Description("F")]
		List,

		[Description("Q")]
		Sql,

		[Description("E")]
		ExistingValues,

		[Description("N")]
		None,

		[Description("S")]
		SqlWithSubstitution
	}
}
