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
		SqlWithSubstitution,

		// Value list kinds the business layer (016) names that have no stored code here.
		/// <summary>
		/// Multi
		/// </summary>
		Multi,
		/// <summary>
		/// Multicolumn
		/// </summary>
		Multicolumn,
		/// <summary>
		/// Percent
		/// </summary>
		Percent,
		/// <summary>
		/// Single
		/// </summary>
		Single,
		/// <summary>
		/// Sum
		/// </summary>
		Sum,
		/// <summary>
		/// Table
		/// </summary>
		Table,
		/// <summary>
		/// Task Filter
		/// </summary>
		TaskFilter
	}
}
