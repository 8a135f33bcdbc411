// Stand-in for the report engine's document. The .rpt layout is the engine's own file and isn't
// made: ExportToDisk writes a plain PDF that lists the report's parameters and the rows of its
// tables and sub-reports, one text line each.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using CrystalDecisions.Shared;
using PdfSharpCore.Drawing;
using PdfSharpCore.Pdf;

namespace CrystalDecisions.CrystalReports.Engine
{
    public class ReportDocument : IDisposable
    {
        private readonly List<DataTable> _Tablas = new List<DataTable>();
        private readonly List<KeyValuePair<string, object>> _Parametros = new List<KeyValuePair<string, object>>();

        public string FileName { get; private set; }

        public Subreports Subreports { get; } = new Subreports();

        /// <summary>
        /// Only records the name and reads nothing, unlike the report engine, which opens and loads
        /// the report file given here.
        /// </summary>
        public void Load(string fileName)
        {
            FileName = fileName;
        }

        /// <summary>
        /// Lets go of the tables and parameters; the stand-in holds nothing else.
        /// </summary>
        public void Dispose()
        {
            _Tablas.Clear();
            _Parametros.Clear();
        }

        public void SetDataSource(object dataSource)
        {
            _Tablas.Clear();
            if (dataSource is DataSet)
                _Tablas.AddRange(((DataSet)dataSource).Tables.Cast<DataTable>());
            else if (dataSource is DataTable)
                _Tablas.Add((DataTable)dataSource);
            else
                throw new ArgumentException("Origen de datos no admitido");
        }

        public void SetParameterValue(string name, object value)
        {
            if (value is ParameterDiscreteValue)
                value = ((ParameterDiscreteValue)value).Value;
            _Parametros.RemoveAll(p => p.Key == name);
            _Parametros.Add(new KeyValuePair<string, object>(name, value));
        }

        /// <summary>
        /// The report's lines: its parameters, then each table's rows (cells split by " | ").
        /// </summary>
        private IEnumerable<string> Lineas()
        {
            yield return "Informe: " + Path.GetFileName(FileName);
            foreach (var p in _Parametros)
                yield return "Parámetro " + p.Key + " = " + Texto(p.Value);
            foreach (var tabla in _Tablas)
            {
                yield return "Tabla " + tabla.TableName + ": " + string.Join(" | ", tabla.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
                foreach (DataRow fila in tabla.Rows)
                    yield return "Fila " + tabla.TableName + ": " + string.Join(" | ", fila.ItemArray.Select(Texto));
            }
            foreach (var sub in Subreports.Documentos)
            {
                yield return "Subinforme " + sub.Key;
                foreach (string linea in sub.Value.Lineas().Skip(1))
                    yield return linea;
            }
        }

        private static string Texto(object valor)
        {
            return Convert.ToString(valor, CultureInfo.InvariantCulture).Replace("\r", "").Replace("\n", " / ");
        }

        /// <summary>
        /// The format type is ignored and a PDF is always written, whereas the report engine
        /// exports in the format that is asked for.
        /// </summary>
        public void ExportToDisk(ExportFormatType formatType, string fileName)
        {
            var documento = new PdfDocument();
            documento.Options.NoCompression = true;
            documento.Options.CompressContentStreams = false;
            var fuente = new XFont("DejaVu Sans", 8, XFontStyle.Regular, new XPdfFontOptions(PdfFontEncoding.WinAnsi));
            XGraphics grafico = null;
            double y = 0;
            foreach (string linea in Lineas())
            {
                if (grafico == null || y > 800)
                {
                    grafico?.Dispose();
                    grafico = XGraphics.FromPdfPage(documento.AddPage());
                    y = 40;
                }
                grafico.DrawString(linea, fuente, XBrushes.Black, 30, y);
                y += 11;
            }
            grafico.Dispose();
            documento.Save(fileName);
        }
    }

    public class Subreports
    {
        internal readonly List<KeyValuePair<string, ReportDocument>> Documentos = new List<KeyValuePair<string, ReportDocument>>();

        public ReportDocument this[string name]
        {
            get
            {
                var sub = Documentos.FirstOrDefault(d => d.Key == name).Value;
                if (sub == null)
                {
                    sub = new ReportDocument();
                    sub.Load(name);
                    Documentos.Add(new KeyValuePair<string, ReportDocument>(name, sub));
                }
                return sub;
            }
        }

        public ReportDocument this[int index]
        {
            get
            {
                while (Documentos.Count <= index)
                    _ = this["Subinforme" + Documentos.Count];
                return Documentos[index].Value;
            }
        }
    }
}
