/*
 * Comparison directions whose Description holds the operator symbol; Undefined's description is
 * null.
 */
using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
	[YAXEnumDefaultValueAttribute(ValidationType.Undefined)]
	public enum ValidationType
	{
		[Description(null)]
		Undefined,

		[Description(">")]
		Greater,

		[Description("<")]
		Less
	}
}
