// Stand-in for Telerik's spreadsheet and PDF export libraries (not served): a plain stand-in.
// It holds the workbook JSON and the page setup it is given; it renders no PDF, and Export says so.
using System;
using System.Collections.Generic;
using System.IO;

namespace Telerik.Windows.Documents.Model
{
    public enum PaperTypes
    {
        A4
    }

    public enum PageOrientation
    {
        Portrait
    }
}

namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders
{
    public enum ExportWhat
    {
        ActiveSheet
    }
}

namespace Telerik.Windows.Documents.Spreadsheet.Model.Printing
{
    using Telerik.Windows.Documents.Model;

    public class PageMargins
    {
        /// <summary>
        /// All three presets are bare instances with no distances set, so Normal, Narrow and Wide
        /// margins are the same here, whereas Telerik's presets each carry their own margin sizes.
        /// </summary>
        public static readonly PageMargins NormalMargins = new PageMargins();
        public static readonly PageMargins NarrowMargins = new PageMargins();
        public static readonly PageMargins WideMargins = new PageMargins();
    }

    public class WorksheetPrintOptions
    {
        public bool PrintGridlines { get; set; }
    }

    public class WorksheetPageSetup
    {
        public PaperTypes PaperType { get; set; }
        public PageOrientation PageOrientation { get; set; }
        public bool CenterHorizontally { get; set; }
        public bool CenterVertically { get; set; }
        public WorksheetPrintOptions PrintOptions { get; } = new WorksheetPrintOptions();
        public PageMargins Margins { get; set; }
    }
}

namespace Telerik.Windows.Documents.Spreadsheet.Model
{
    using Telerik.Windows.Documents.Spreadsheet.Model.Printing;

    public class Worksheet
    {
        public WorksheetPageSetup WorksheetPageSetup { get; } = new WorksheetPageSetup();
    }

    public class Workbook
    {
        public Workbook(string json)
        {
            Json = json;
        }

        /// <summary>The spreadsheet JSON the workbook was made from.</summary>
        public string Json { get; }

        public List<Worksheet> Worksheets { get; } = new List<Worksheet>();
    }
}

namespace Telerik.Web.Spreadsheet
{
    public class Workbook
    {
        private readonly string mJson;

        private Workbook(string json)
        {
            mJson = json;
        }

        public static Workbook FromJson(string json)
        {
            return new Workbook(json);
        }

        public Telerik.Windows.Documents.Spreadsheet.Model.Workbook ToDocument()
        {
            return new Telerik.Windows.Documents.Spreadsheet.Model.Workbook(mJson);
        }
    }
}

namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders.Pdf.Export
{
    public class PdfExportSettings
    {
        public PdfExportSettings(ExportWhat exportWhat, bool ignorePrintArea)
        {
            ExportWhat = exportWhat;
            IgnorePrintArea = ignorePrintArea;
        }

        public ExportWhat ExportWhat { get; }
        public bool IgnorePrintArea { get; }
    }
}

namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders.Pdf
{
    using Telerik.Windows.Documents.Spreadsheet.FormatProviders.Pdf.Export;
    using Telerik.Windows.Documents.Spreadsheet.Model;

    public class PdfFormatProvider
    {
        public PdfExportSettings ExportSettings { get; set; }

        public void Export(Workbook workbook, Stream output)
        {
            throw new NotSupportedException("PDF export is not available: Telerik is replaced by a stand-in.");
        }
    }
}
