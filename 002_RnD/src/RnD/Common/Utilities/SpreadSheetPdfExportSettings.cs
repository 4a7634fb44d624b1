/*
 * Plain field holder for a spreadsheet PDF export: the data string, Telerik export-scope, paper
 * and orientation values, centering, gridline and fit-to-page flags, and an integer margin.
 */
using System;
using Telerik.Windows.Documents.Model;
using Telerik.Windows.Documents.Spreadsheet.FormatProviders;
using Telerik.Windows.Documents.Spreadsheet.FormatProviders.Pdf;

namespace RnD.Common.Utilities
{
    public class SpreadSheetPdfExportSettings
	{
		public String Data;

		public ExportWhat ExportWhat;

		public PaperTypes PaperType;

		public PageOrientation PageOrientation;

		public Boolean CenterH;

		public Boolean CenterV;

		public Boolean PrintGridlines;

		public Boolean FitToPage;

		public Int32 Margin;
	}
}
