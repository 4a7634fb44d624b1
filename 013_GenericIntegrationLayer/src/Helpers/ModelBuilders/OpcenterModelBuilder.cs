/*
 * Builds the whole OData model by running one entity builder after another against the same
 * ODataModelBuilder, then registering a fixed list of complex types. Each builder adds its own
 * named entity set and type setup. Some builders also run builders for related entities, so those
 * entities come in through their parent rather than being listed here. For example,
 * RndvWt_ModelBuilder builds RndvWtAu, RndvWtRows and RndvWtIp.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{

	/// <summary>
	/// Builds Opcenter Odata(v4) model
	/// </summary>
	public class OpcenterModelBuilder
	{
		/// <summary>
		/// Static and stateless: the only state is the builder passed in, which every call below
		/// changes in place, so the model ends up holding everything registered here.
		/// </summary>
		public static void BuildModel(ODataModelBuilder builder)
		{
			// Each builder is created fresh and used once. A new entity appears in the model only
			// if its builder is added to this list or to some parent's BuildRelatedEntities.
			new RndvSc_ModelBuilder().BuildModel(builder);
			new RndvRq_ModelBuilder().BuildModel(builder);
			new RndvSp_ModelBuilder().BuildModel(builder);
			new RndvWs_ModelBuilder().BuildModel(builder);
			new RndvMaterial_ModelBuilder().BuildModel(builder);
			new RndvDc_ModelBuilder().BuildModel(builder);
			new RndvDcTp_ModelBuilder().BuildModel(builder);
			new RndvEq_ModelBuilder().BuildModel(builder);
			new RndvEqTp_ModelBuilder().BuildModel(builder);
			new RndvPc_ModelBuilder().BuildModel(builder);
			new RndvCh_ModelBuilder().BuildModel(builder);
			new RndvRt_ModelBuilder().BuildModel(builder);
			new RndvIp_ModelBuilder().BuildModel(builder);
			new RndvIe_ModelBuilder().BuildModel(builder);
			new RndvSt_ModelBuilder().BuildModel(builder);
			new RndvStype_ModelBuilder().BuildModel(builder);
			new RndvSpreadSheetCo_ModelBuilder().BuildModel(builder);
			new RndvSpreadSheetOp_ModelBuilder().BuildModel(builder);
			new RndvPp_ModelBuilder().BuildModel(builder);
			new RndvLc_ModelBuilder().BuildModel(builder);
			new RndvSs_ModelBuilder().BuildModel(builder);
			new RndvPr_ModelBuilder().BuildModel(builder);
			new RndvFr_ModelBuilder().BuildModel(builder);
			new RndvComp_ModelBuilder().BuildModel(builder);
			new RndvAl_ModelBuilder().BuildModel(builder);
			new RndvFn_ModelBuilder().BuildModel(builder);
			new RndvGr_ModelBuilder().BuildModel(builder);
			new RndvReg_ModelBuilder().BuildModel(builder);
			new RndvSyn_ModelBuilder().BuildModel(builder);
			new RndvLo_ModelBuilder().BuildModel(builder);
			new RndvLoType_ModelBuilder().BuildModel(builder);
			new RndvLu_ModelBuilder().BuildModel(builder);
			new RndvMt_ModelBuilder().BuildModel(builder);
			new RndvMtEqTp_ModelBuilder().BuildModel(builder);
			new RndvRScMe_ModelBuilder().BuildModel(builder);
			new RndvRScPa_ModelBuilder().BuildModel(builder);
			new RndvRScPg_ModelBuilder().BuildModel(builder);
			new RndvStyleDef_ModelBuilder().BuildModel(builder);
			new RndvUnit_ModelBuilder().BuildModel(builder);
			new RndvUp_ModelBuilder().BuildModel(builder);
			new RndvUs_ModelBuilder().BuildModel(builder);
			new RndvVersionInfo_ModelBuilder().BuildModel(builder);
			new RndvWellType_ModelBuilder().BuildModel(builder);
			new RndvWp_ModelBuilder().BuildModel(builder);
			new RndvWf_ModelBuilder().BuildModel(builder);
			new RndvSch_ModelBuilder().BuildModel(builder);
			// This call also registers the RndvWtAu, RndvWtRows and RndvWtIp sets through
			// BuildRelatedEntities, which is why those three are not listed separately.
			new RndvWt_ModelBuilder().BuildModel(builder);
			new RndvEv_ModelBuilder().BuildModel(builder);
			new RndvContext_ModelBuilder().BuildModel(builder);
			new RndvAu_ModelBuilder().BuildModel(builder);
			new RndvCm_ModelBuilder().BuildModel(builder);
			new RndvContact_ModelBuilder().BuildModel(builder);
			new RndvCp_ModelBuilder().BuildModel(builder);
			new RndvCy_ModelBuilder().BuildModel(builder);
			new RndvObDcTp_ModelBuilder().BuildModel(builder);
			new RndvPl_ModelBuilder().BuildModel(builder);
			new RndvPlt_ModelBuilder().BuildModel(builder);
			new RndvPref_ModelBuilder().BuildModel(builder);
			new RndvLang_ModelBuilder().BuildModel(builder);
			new RndvLy_ModelBuilder().BuildModel(builder);

			// Complex types are added after all entity sets. They give the model definitions for
			// the argument and result shapes named in RegisterComplexTypes, which are not entity
			// sets and carry no keys.
			RegisterComplexTypes(builder);
		}

		/// <summary>
		/// Each call declares one type as a complex type in the model; a type left off this list is
		/// not declared by this method.
		/// </summary>
		private static void RegisterComplexTypes(ODataModelBuilder builder)
		{
			// These types come from two namespaces, RALSATO.Common.Models and RALSATO.Models; a new
			// argument type must be added from whichever namespace defines it.
			builder.ComplexType<RALSATO.Common.Models.NewAttribute>();
			builder.ComplexType<RALSATO.Common.Models.NewAttributeResult>();
			builder.ComplexType<RALSATO.Common.Models.AttributeValue>();
			builder.ComplexType<RALSATO.Common.Models.UpdateIiArguments>();
			builder.ComplexType<RALSATO.Models.UpdateIcArguments>();
			builder.ComplexType<RALSATO.Models.UpdateSpIcArguments>();
			builder.ComplexType<RALSATO.Models.UpdateScArguments>();
			builder.ComplexType<RALSATO.Models.UpdateRqArguments>();
			builder.ComplexType<RALSATO.Models.NextStatus>();
			builder.ComplexType<RALSATO.Common.Models.UpdateScPgArguments>();
			builder.ComplexType<RALSATO.Common.Models.UpdateScPaArguments>();
			builder.ComplexType<RALSATO.Common.Models.UpdateScMeArguments>();
			builder.ComplexType<RALSATO.Common.Models.UpdateScMeCellArguments>();
			builder.ComplexType<RALSATO.Common.Models.ExistingDocumentsArguments>();
			builder.ComplexType<RALSATO.Common.Models.ShortDescriptionArgument>();
			builder.ComplexType<RALSATO.Common.Models.BomItemArguments>();
			builder.ComplexType<RALSATO.Common.Models.BomArguments>();
		}
	}
}
