// Stand-in for CrystalDecisions.Shared (Crystal Reports runtime): the export option types that
// callers fill before ReportDocument.Export / ExportToDisk.
namespace CrystalDecisions.Shared
{
    /// <summary>
    /// Only five formats; the Crystal enum also has others, such as Excel.
    /// </summary>
    public enum ExportFormatType
    {
        NoFormat = 0,
        RichText = 2,
        WordForWindows = 3,
        PortableDocFormat = 5,
        Text = 9,
    }

    public enum ExportDestinationType
    {
        NoDestination = 0,
        DiskFile = 1,
    }

    public interface IExportFormatOptions { }

    public class PdfRtfWordFormatOptions : IExportFormatOptions { }

    public class DiskFileDestinationOptions
    {
        public string DiskFileName { get; set; }
    }

    public class ExportOptions
    {
        public ExportDestinationType ExportDestinationType { get; set; }
        public ExportFormatType ExportFormatType { get; set; }
        public IExportFormatOptions ExportFormatOptions { get; set; }
        public object DestinationOptions { get; set; }
    }
}
