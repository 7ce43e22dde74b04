// Stand-in for the report engine (CrystalDecisions): the plain document a report exports instead of its layout, a
// real PDF made with PDFsharp: the report's name, its parameters ("Name: value") and, for each table of its data
// source, the column names and one line a row ("value | value"), wrapped at the page width, as many A4 pages as
// that takes. Dates read dd/MM/yyyy and numbers use the invariant culture.
// PDFsharp finds no font by itself here: unless another fallback is set, the fonts come from the machine's
// TrueType files (a monospaced one first, such as Debian's DejaVu Sans Mono), for any family asked.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;

namespace CrystalDecisions.CrystalReports.Engine
{
    internal static class PlainDocument
    {
        const double Margin = 40, LineHeight = 11;
        static readonly XFont font = Font();

        static XFont Font()
        {
            if (GlobalFontSettings.FallbackFontResolver == null) GlobalFontSettings.FallbackFontResolver = new MachineFonts();
            return new XFont("Courier New", 8, XFontStyleEx.Regular, new XPdfFontOptions(PdfFontEncoding.WinAnsi));
        }

        internal static PdfDocument Render(ReportDocument report)
        {
            var document = new PdfDocument();
            document.Info.Title = report.Name;
            XGraphics page = null;
            double y = 0, bottom = 0;
            int width = 0;
            foreach (var line in Lines(report))
            {
                var rest = line;
                do
                {
                    if (page == null || y > bottom)
                    {
                        page?.Dispose();
                        var pdfPage = document.AddPage();
                        page = XGraphics.FromPdfPage(pdfPage);
                        y = Margin + LineHeight;
                        bottom = pdfPage.Height.Point - Margin;
                        width = (int)((pdfPage.Width.Point - 2 * Margin) / page.MeasureString("M", font).Width);
                    }
                    var part = rest.Length > width ? rest.Substring(0, width) : rest;
                    rest = rest.Substring(part.Length);
                    if (part.Length > 0) page.DrawString(part, font, XBrushes.Black, Margin, y);
                    y += LineHeight;
                } while (rest.Length > 0);
            }
            page?.Dispose();
            return document;
        }

        static IEnumerable<string> Lines(ReportDocument report)
        {
            yield return report.Name;
            yield return "";
            yield return "Parametri:";
            foreach (var parameter in report.DataDefinition.ParameterFields)
                yield return "  " + parameter.Name + ": " + Text(parameter.Value);
            foreach (var table in report.Tables)
            {
                yield return "";
                yield return "Dati " + table.TableName + ": " + table.Rows.Count + " righe";
                yield return "  " + string.Join(" | ", table.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
                foreach (DataRow row in table.Rows)
                    yield return "  " + string.Join(" | ", row.ItemArray.Select(Text));
            }
        }

        static string Text(object value)
        {
            if (value is DateTime date)
                return date.ToString(date.TimeOfDay == TimeSpan.Zero ? "dd/MM/yyyy" : "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture);
            var text = value is IFormattable formattable ? formattable.ToString(null, CultureInfo.InvariantCulture) : Convert.ToString(value);
            return text.Replace("\r\n", " ").Replace('\n', ' ').Replace('\r', ' ');
        }

        sealed class MachineFonts : IFontResolver
        {
            static readonly string file = Find();

            public FontResolverInfo ResolveTypeface(string familyName, bool bold, bool italic) =>
                file == null ? null : new FontResolverInfo(file, bold, italic);

            public byte[] GetFont(string faceName) => File.ReadAllBytes(faceName);

            static string Find()
            {
                var home = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
                var files = new[] { Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts",
                                    Path.Combine(home, ".fonts"), Path.Combine(home, ".local", "share", "fonts") }
                    .Where(d => d != "" && Directory.Exists(d))
                    .SelectMany(d => Directory.EnumerateFiles(d, "*", SearchOption.AllDirectories))
                    .Where(f => f.EndsWith(".ttf", StringComparison.OrdinalIgnoreCase))
                    .OrderBy(f => f, StringComparer.Ordinal).ToList();
                return files.FirstOrDefault(f => Path.GetFileName(f).Equals("DejaVuSansMono.ttf", StringComparison.OrdinalIgnoreCase))
                    ?? files.FirstOrDefault(f => Path.GetFileName(f).IndexOf("Mono", StringComparison.OrdinalIgnoreCase) >= 0)
                    ?? files.FirstOrDefault();
            }
        }
    }
}
