/*
 * Describes how RndvRScMeCell appears over OData: a nine-property composite key and an entity set.
 * Several properties are swapped for string or main and translated variants that keep the original
 * names. The spreadsheet entity is built into the same model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRScMeCell_ModelBuilder : ModelBuilderBase<RndvRScMeCell>
    {
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRScMeCell> typeConfig)
		{
			// Same key properties as the spreadsheet entity except ID; the order of REANALYSIS and
			// CELL differs.
			typeConfig.HasKey(x => x.SC);
			typeConfig.HasKey(x => x.PG);
			typeConfig.HasKey(x => x.PGNODE);
			typeConfig.HasKey(x => x.PA);
			typeConfig.HasKey(x => x.PANODE);
			typeConfig.HasKey(x => x.ME);
			typeConfig.HasKey(x => x.MENODE);
			typeConfig.HasKey(x => x.REANALYSIS);
			typeConfig.HasKey(x => x.CELL);
		}
		protected override EntitySetConfiguration<RndvRScMeCell> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvRScMeCell>("RndvRScMeCell");
		}
		protected override void IgnoreProperties(EntityTypeConfiguration<RndvRScMeCell> typeConfig)
		{
			// The original property is ignored before its replacement takes its name, so the model
			// never holds two properties with one name; clients see CELL_TP carrying the
			// CELL_TP_STR value.
			typeConfig.Ignore(x => x.CELL_TP);
			typeConfig.Property(x => x.CELL_TP_STR).Name = "CELL_TP";
			typeConfig.Ignore(x => x.IS_PROTECTED);
			typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
			typeConfig.Ignore(x => x.MANDATORY);
			typeConfig.Property(x => x.MANDATORY_STR).Name = "MANDATORY";
			typeConfig.Ignore(x => x.HIDDEN);
			typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";
			typeConfig.Ignore(x => x.DSP_TITLE);
			typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
			typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
			typeConfig.Ignore(x => x.VALUE_S);
			typeConfig.Property(x => x.VALUE_S_MAIN).Name = "VALUE_S";
			typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";
			typeConfig.Ignore(x => x.RndvRScMeCellLang);
		}
		protected override void BuildRelatedEntities(ODataModelBuilder builder)
		{
			// Passing this builder puts the spreadsheet entity into the same model rather than a
			// separate one.
			new RndvRScMeCellSpreadSheet_ModelBuilder().BuildModel(builder);
		}
	} 
}
