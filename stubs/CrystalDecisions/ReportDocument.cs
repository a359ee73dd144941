// Stand-in for CrystalDecisions.CrystalReports.Engine.ReportDocument (Crystal Reports runtime).
// It can't run a .rpt's layout or query: Load records the report file, SetDataSource and
// SetParameterValue keep what they are given, and Export / ExportToDisk write a plain document
// (PDF, RTF or text) that lists the report, its parameters and the rows of its data source.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using CrystalDecisions.Shared;

namespace CrystalDecisions.CrystalReports.Engine
{
    public class ReportDocument : IDisposable
    {
        private readonly List<KeyValuePair<string, object>> parameters = new List<KeyValuePair<string, object>>();
        private DataSet data;

        public ReportDocument() { ExportOptions = new ExportOptions(); }

        public ExportOptions ExportOptions { get; private set; }
        public string FileName { get; private set; }
        public bool IsLoaded { get { return FileName != null; } }

        public void Load(string filename)
        {
            // A missing or empty path throws FileNotFoundException here, while the Crystal Reports
            // runtime rejects a bad report path with its own LoadSaveReportException.
            if (string.IsNullOrEmpty(filename) || !File.Exists(filename))
                throw new FileNotFoundException("Load report failed.", filename);
            FileName = filename;
        }

        public void SetDataSource(DataSet dataSet) { data = dataSet; }

        public void SetDataSource(DataTable dataTable)
        {
            var ds = new DataSet();
            ds.Tables.Add(dataTable.Copy());
            data = ds;
        }

        public void SetDataSource(object value)
        {
            // Only DataSet and DataTable are accepted; the Crystal runtime also takes an
            // IDataReader or an IEnumerable of objects, which this stub rejects with
            // ArgumentException.
            if (value is DataSet) SetDataSource((DataSet)value);
            else if (value is DataTable) SetDataSource((DataTable)value);
            else throw new ArgumentException("Unsupported data source type: " + (value == null ? "null" : value.GetType().FullName));
        }

        public void SetParameterValue(string name, object val)
        {
            CheckLoaded();
            int i = parameters.FindIndex(p => string.Equals(p.Key, name, StringComparison.OrdinalIgnoreCase));
            if (i >= 0) parameters[i] = new KeyValuePair<string, object>(name, val);
            else parameters.Add(new KeyValuePair<string, object>(name, val));
        }

        public void SetParameterValue(int index, object val)
        {
            CheckLoaded();
            while (parameters.Count <= index)
                parameters.Add(new KeyValuePair<string, object>("Parameter" + (parameters.Count + 1), null));
            parameters[index] = new KeyValuePair<string, object>(parameters[index].Key, val);
        }

        public void Export()
        {
            // Only disk files are written; the Crystal runtime can also export to other
            // destinations, such as an Exchange folder or mail, which throw here.
            if (ExportOptions.ExportDestinationType != ExportDestinationType.DiskFile)
                throw new InvalidOperationException("Only ExportDestinationType.DiskFile is supported.");
            var dest = ExportOptions.DestinationOptions as DiskFileDestinationOptions;
            if (dest == null || string.IsNullOrEmpty(dest.DiskFileName))
                throw new InvalidOperationException("Missing DiskFileDestinationOptions.DiskFileName.");
            ExportToDisk(ExportOptions.ExportFormatType, dest.DiskFileName);
        }

        public void ExportToDisk(ExportFormatType formatType, string fileName)
        {
            CheckLoaded();
            var lines = ContentLines();
            switch (formatType)
            {
                case ExportFormatType.PortableDocFormat:
                    File.WriteAllBytes(fileName, SimplePdf(lines));
                    break;
                case ExportFormatType.WordForWindows:
                case ExportFormatType.RichText:
                    File.WriteAllText(fileName, SimpleRtf(lines), Encoding.ASCII);
                    break;
                default:
                    File.WriteAllLines(fileName, lines, Encoding.UTF8);
                    break;
            }
        }

        public void Close()
        {
            FileName = null;
            parameters.Clear();
            data = null;
        }

        public void Dispose() { Close(); }

        private void CheckLoaded()
        {
            if (!IsLoaded) throw new InvalidOperationException("Report not loaded.");
        }

        private List<string> ContentLines()
        {
            var lines = new List<string> { Path.GetFileNameWithoutExtension(FileName) };
            foreach (var p in parameters)
                lines.Add(p.Key + " = " + Convert.ToString(p.Value));
            if (data != null)
            {
                foreach (DataTable t in data.Tables)
                {
                    lines.Add("");
                    lines.Add("[" + t.TableName + "]");
                    lines.Add(string.Join(" | ", t.Columns.Cast<DataColumn>().Select(c => c.ColumnName)));
                    foreach (DataRow r in t.Rows)
                        lines.Add(string.Join(" | ", r.ItemArray.Select(v => Convert.ToString(v))));
                }
            }
            return lines;
        }

        private static string SimpleRtf(List<string> lines)
        {
            var sb = new StringBuilder(@"{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 ");
            foreach (var line in lines)
            {
                foreach (char c in line)
                {
                    if (c == '\\' || c == '{' || c == '}') sb.Append('\\').Append(c);
                    else if (c > 127) sb.Append(@"\u").Append((int)c).Append('?');
                    else sb.Append(c);
                }
                sb.Append(@"\par ");
            }
            return sb.Append('}').ToString();
        }

        // A PDF 1.4 file with Helvetica text, 60 lines a page.
        private static byte[] SimplePdf(List<string> lines)
        {
            var latin1 = Encoding.GetEncoding(28591);
            var pages = new List<List<string>>();
            for (int i = 0; i < Math.Max(lines.Count, 1); i += 60)
                pages.Add(lines.Skip(i).Take(60).ToList());
            var objects = new List<string>();
            objects.Add("<< /Type /Catalog /Pages 2 0 R >>");
            var kids = string.Join(" ", pages.Select((p, i) => (4 + 2 * i) + " 0 R"));
            objects.Add("<< /Type /Pages /Kids [" + kids + "] /Count " + pages.Count + " >>");
            objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>");
            for (int i = 0; i < pages.Count; i++)
            {
                var content = new StringBuilder("BT /F1 9 Tf 40 800 Td 12 TL\n");
                foreach (var line in pages[i])
                {
                    var esc = line.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)");
                    content.Append('(').Append(esc).Append(") Tj T*\n");
                }
                content.Append("ET");
                var body = content.ToString();
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (5 + 2 * i) + " 0 R >>");
                objects.Add("<< /Length " + latin1.GetByteCount(body) + " >>\nstream\n" + body + "\nendstream");
            }
            var ms = new MemoryStream();
            var offsets = new List<long>();
            Action<string> write = s => { var b = latin1.GetBytes(s); ms.Write(b, 0, b.Length); };
            write("%PDF-1.4\n");
            for (int i = 0; i < objects.Count; i++)
            {
                offsets.Add(ms.Position);
                write((i + 1) + " 0 obj\n" + objects[i] + "\nendobj\n");
            }
            long xref = ms.Position;
            write("xref\n0 " + (objects.Count + 1) + "\n0000000000 65535 f \n");
            foreach (var o in offsets) write(o.ToString("D10") + " 00000 n \n");
            write("trailer\n<< /Size " + (objects.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            return ms.ToArray();
        }
    }
}
