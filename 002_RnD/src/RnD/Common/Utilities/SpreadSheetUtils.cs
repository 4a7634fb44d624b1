/*
 * Turns spreadsheet JSON into a PDF held in memory. The JSON is loaded into a workbook under an
 * invariant-culture scope, and the requested paper, orientation, centering, gridlines and margins
 * are applied to every worksheet. The workbook is then exported through a PDF provider.
 */
namespace RnD.Common.Utilities
{
    using System.IO;
    using Telerik.Windows.Documents.Spreadsheet.FormatProviders.Pdf;
    using Telerik.Windows.Documents.Spreadsheet.FormatProviders.Pdf.Export;
    using Telerik.Windows.Documents.Spreadsheet.Model;
    using Telerik.Windows.Documents.Spreadsheet.Model.Printing;

    public static class SpreadSheetUtils
    {
        public static MemoryStream ExportToPdf(SpreadSheetPdfExportSettings data)
        {
            SpreadSheetInvariantCultureScope lCultureScope = new SpreadSheetInvariantCultureScope();
            Workbook lWorkbook = Telerik.Web.Spreadsheet.Workbook.FromJson(data.Data).ToDocument();


            PdfFormatProvider lPdfProvider = new PdfFormatProvider
            {
                ExportSettings = new PdfExportSettings(data.ExportWhat, false)
            };

            PageMargins lMargin;
            // Margin 1 selects narrow margins and 2 wide margins; any other value, including 0,
            // gives normal margins.
            switch (data.Margin)
            {
                case 1:
                    {
                        lMargin = PageMargins.NarrowMargins;
                        break;
                    }
                case 2:
                    {
                        lMargin = PageMargins.WideMargins;
                        break;
                    }
                default:
                    {
                        lMargin = PageMargins.NormalMargins;
                        break;
                    }
            }
            foreach (Worksheet sheet in lWorkbook.Worksheets)
            {
                WorksheetPageSetup lPageSetup = sheet.WorksheetPageSetup;
                lPageSetup.PaperType = data.PaperType;
                lPageSetup.PageOrientation = data.PageOrientation;
                lPageSetup.CenterHorizontally = data.CenterH;
                lPageSetup.CenterVertically = data.CenterV;
                lPageSetup.PrintOptions.PrintGridlines = data.PrintGridlines;
                lPageSetup.Margins = lMargin;

            }

            MemoryStream lMemoryStream = new MemoryStream();
            lPdfProvider.Export(lWorkbook, lMemoryStream);
            // The stream is rewound so the caller, who owns it, reads the PDF from the start.
            lMemoryStream.Seek(0, SeekOrigin.Begin);

            // The culture scope is closed only after export, since both loading and exporting run
            // inside it.
            lCultureScope.Dispose();
            return lMemoryStream;
        }

    }
}
