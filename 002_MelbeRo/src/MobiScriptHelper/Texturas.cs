/*
 * Mirrors the catalog's materials table in memory: TablaTexturas is a list of Textura rows that
 * loads the catalog file on construction and can fill itself by reading every rank. Each Textura
 * maps its fields to fixed columns of that table. Rows are built either by reading an existing
 * rank or from given values; in the second case, four of the coefficient fields get defaults that
 * depend on whether a file is set. Writes locate a line by reference or code, insert one when none
 * matches, then write column by column. The list's Rank is the target line for reference writes
 * and is set by code writes, which also advance its Line on insert.
 */
using KD.SDK;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MelbeRo.Utils;
using static KD.SDK.CatalogEnum;

namespace MelbeRo.MobiScriptHelper
{
    public class TablaTexturas : List<Textura>
    {
        /// <summary>
        /// Taken from the application at construction and replaceable through CurrentCatalog;
        /// Texturas and new Textura items use whichever catalog is current.
        /// </summary>
        private KD.SDK.Catalog _Catalog;
        private KD.SDK.Appli _Appli;

        private string _FicheroCatalogo;
        private string _ClaveCatalogo;

        /// <summary>
        /// Shared cursor. AddWriteByReferencia uses Rank as its target line, Textura.WriteByCodigo
        /// sets Rank, and Line is advanced by one each time WriteByCodigo inserts a row.
        /// </summary>
        private int _Rank;
        private int _Line;

        public int Rank { get => _Rank; set => _Rank = value; }
        public int Line { get => _Line; set => _Line = value; }

        public TablaTexturas(Appli appli, string ficheroCatalogo, string claveCatalogo, bool cargar = false)
        {
            _Appli = appli;
            _Catalog = appli.Catalog;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;

            // An empty file name falls back to the catalog's temporary directory.
            if(string.IsNullOrEmpty(_FicheroCatalogo))
                _FicheroCatalogo = _Catalog.GetInfo(InfoId.info_temporary_directory);

            // The file is loaded before Texturas is queried, so the count below is taken after the
            // load.
            _Appli.Catalog.FileLoad(_FicheroCatalogo, claveCatalogo);
            // Because & does not short-circuit, the line count is queried even when cargar is
            // false. Loading happens only when the table has lines and cargar is true.
            if (Texturas > 0 & cargar)
                Carga();
        }

        public string FicheroCatalogo { get => _FicheroCatalogo; set => _FicheroCatalogo = value; }
        public string ClaveCatalogo { get => _ClaveCatalogo; set => _ClaveCatalogo = value; }
        public KD.SDK.Catalog CurrentCatalog { get => _Catalog; set => _Catalog = value; }

        /// <summary>
        /// Read live from the catalog on each access, not from the list's Count.
        /// </summary>
        public int Texturas { get => _Catalog.TableGetLinesNb(TableId.table_materials); }

        public void Carga()
        {
            LoadTexturas();
        }

        /// <summary>
        /// Clear comes first so a reload replaces the items instead of duplicating them. The count
        /// is taken once; with 3 lines, ranks 0, 1 and 2 are read and appended in that order.
        /// </summary>
        private void LoadTexturas()
        {
            Clear();
            int n = Texturas;
            for (int rank = 0; rank < n; rank++)
            {
                LoadByRank(rank);
            }
        }

        /// <summary>
        /// Appends without checking whether an item from the same rank is already in the list.
        /// </summary>
        public void LoadByRank(int rank)
        {
            Textura textura = new Textura(this);
            textura.LoadTextureByRank(rank);
            Add(textura);
        }

        /// <summary>
        /// Color, Ancho, Fondo and Adjunto are passed as empty strings, so a non-empty fichero
        /// alone decides which coefficient defaults the constructor picks.
        /// </summary>
        public void AddWriteByReferencia(string codigo, string referencia, string fichero)
        {
            AddWriteByReferencia(codigo, referencia, "", fichero, "", "", "");
        }

        /// <summary>
        /// Writes at rank 0 with the list's Rank as the line, then appends the item whatever the
        /// write returned.
        /// </summary>
        public void AddWriteByReferencia(string codigo, string referencia, string color, string fichero, string ancho, string fondo, string adjunto)
        {
            Textura textura = new Textura(codigo, referencia, color, fichero, ancho, fondo, adjunto, this);
            textura.WriteByReferencia(0, Rank);
            Add(textura);
        }

        public void AddWriteByCodigo(string codigo, string referencia, string fichero)
        {
            AddWriteByCodigo(codigo, referencia, "", fichero, "", "", "");
        }

        /// <summary>
        /// Passes line -1, so Textura.WriteByCodigo takes the line from the code lookup or appends
        /// at the end of the table. The item is appended whatever the write returned.
        /// </summary>
        public void AddWriteByCodigo(string codigo, string referencia, string color, string fichero, string ancho, string fondo, string adjunto)
        {
            Textura textura = new Textura(codigo, referencia, color, fichero, ancho, fondo, adjunto, this);
            textura.WriteByCodigo(0, -1);
            Add(textura);
        }

        public void Add(string codigo, string referencia, string fichero, TablaTexturas parent)
        {
            Add(codigo, referencia, "", fichero, "", "", "", parent);
        }

        /// <summary>
        /// Only builds the item with this list as parent and appends it; nothing is written to the
        /// catalog.
        /// </summary>
        public void Add(string codigo, string referencia, string color, string fichero, string ancho, string fondo, string adjunto, TablaTexturas parent)
        {
            Textura textura = new Textura(codigo, referencia, color, fichero, ancho, fondo, adjunto, this);
            Add(textura);
        }
    }

    /// <summary>
    /// One row of the materials table. Read and Write cover columns 0–5, 8, 13 and 15–17; CoefMetal
    /// in column 14 is written only through WriteCoefMetal and is not read by Read.
    /// </summary>
    public class Textura : MobiScriptTableItem
    {
        private string _Codigo;
        private string _Referencia;
        private string _Color;
        private string _Fichero;
        private string _Ancho;
        private string _Adjunto;
        private string _Fondo;
        private string _CoefEspecular;
        private string _CoefMetal;
        private string _Brillante;
        private string _Reflexion;
        private string _CoefFresnel;

        private TablaTexturas _Parent;

        public string Codigo { get => _Codigo; set => _Codigo = value; }
        public string Referencia { get => _Referencia; set => _Referencia = value; }
        public string Color { get => _Color; set => _Color = value; }
        public string Fichero { get => _Fichero; set => _Fichero = value; }
        public string Ancho { get => _Ancho; set => _Ancho = value; }
        public string Adjunto { get => _Adjunto; set => _Adjunto = value; }
        public string Fondo { get => _Fondo; set => _Fondo = value; }
        public string CoefEspecular { get => _CoefEspecular; set => _CoefEspecular = value; }
        public string CoefMetal { get => _CoefMetal; set => _CoefMetal = value; }
        public string Brillante { get => _Brillante; set => _Brillante = value; }
        public string Reflexion { get => _Reflexion; set => _Reflexion = value; }
        public string CoefFresnel { get => _CoefFresnel; set => _CoefFresnel = value; }

        /// <summary>
        /// Only Ancho and Fondo get defaults, both the text "1000"; every other field stays null
        /// until Read fills it.
        /// </summary>
        public Textura(TablaTexturas parent) : base(TableId.table_materials, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            _Ancho = "1000";
            _Fondo = "1000";
        }

        /// <summary>
        /// Coefficients are stored as text with a comma as the decimal separator. Without a file
        /// they are CoefEspecular "0,20", Reflexion "0,00", Brillante "0,20" and CoefFresnel
        /// "1,00". A non-empty fichero switches them to "0,40", "0,20", "0,60" and "0,10", and
        /// CoefMetal is left null.
        /// </summary>
        public Textura(string codigo, string referencia, string color, string fichero, string ancho, string fondo, string adjunto, TablaTexturas parent) : 
                    base(TableId.table_materials, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            _Codigo = codigo;
            _Referencia = referencia;
            _Color = color;
            _Fichero = fichero;
            _Ancho = ancho;
            _Adjunto = adjunto;
            _Fondo = fondo;
            _CoefEspecular = "0,20";
            _Reflexion = "0,00";
            _Brillante = "0,20";
            _CoefFresnel = "1,00";
            if (!string.IsNullOrEmpty(_Fichero))
            {
                _CoefEspecular = "0,40";
                _Reflexion = "0,20";
                _Brillante = "0,60";
                _CoefFresnel = "0,10";
            }
        }

        public void LoadTextureByRank(int rank)
        {
            Read(-1, rank);
        }

        /// <summary>
        /// Overwrites every field except CoefMetal, including any constructor defaults, all from
        /// the same rank and line.
        /// </summary>
        public void Read(int rank = -1, int line = -2)
        {
            _Codigo = ReadCodigo(rank, line);
            _Referencia = ReadReferencia(rank, line);
            _Color = ReadColor(rank, line);
            _Fichero = ReadFichero(rank, line);
            _Ancho = ReadAncho(rank, line);
            _Fondo = ReadFondo(rank, line);
            _Adjunto = ReadAdjunto(rank, line);
            _CoefEspecular = ReadCoefEspecular(rank, line);
            _Reflexion = ReadReflexion(rank, line);
            _Brillante = ReadBrillante(rank, line);
            _CoefFresnel = ReadCoefFresnel(rank, line);
        }

        /// <summary>
        /// Fixed column indexes of the materials table; columns 6, 7, 9–12 and 14 are not read.
        /// </summary>
        public string ReadCodigo(int rank, int line) => ReadColumnString(rank, line, 0);
        public string ReadReferencia(int rank, int line) => ReadColumnString(rank, line, 1);
        public string ReadColor(int rank, int line) => ReadColumnString(rank, line, 2);
        public string ReadFichero(int rank, int line) => ReadColumnString(rank, line, 3);
        public string ReadAncho(int rank, int line) => ReadColumnString(rank, line, 4);
        public string ReadFondo(int rank, int line) => ReadColumnString(rank, line, 5);
        public string ReadAdjunto(int rank, int line) => ReadColumnString(rank, line, 8);
        public string ReadCoefEspecular(int rank, int line) => ReadColumnString(rank, line, 13);
        public string ReadBrillante(int rank, int line) => ReadColumnString(rank, line, 15);
        public string ReadReflexion(int rank, int line) => ReadColumnString(rank, line, 16);
        public string ReadCoefFresnel(int rank, int line) => ReadColumnString(rank, line, 17);

        /// <summary>
        /// Inserts a new line when the line found is zero or less and the reference column there
        /// does not hold the reference, then writes all columns at that line.
        /// </summary>
        public bool WriteByReferencia(int rank,int line)
        {
            int lineRank = LineRank(Referencia, rank, line);
            if (lineRank <= 0 && ReadReferencia(lineRank, line) != Referencia)
            {
                lineRank = InsertLine(rank, line);
            }
            // Keeps the caller's rank and uses the found or inserted line as the line argument.
            return Write(rank, lineRank);
        }

        public bool WriteByCodigo(int rank, int line)
        {
            bool insert = false;
            int index = -1;
            int lineRank = LineRank(_Codigo,rank,line,ref index,false);
            if (lineRank < 0 && index < 0) // Fin de catálogo
            {
                line = _Parent.CurrentCatalog.TableGetLinesNb(IdTabla, -1);
                line--;
                insert = true;
            }
            else
            {
                if (lineRank < 0) rank = -1; else rank = lineRank;
                if (line < 0) line = index;
            }
            // The computed rank and line are stored on the item, and the rank on the list, before
            // any insert or write.
            Rank = rank;
            Line = line;
            _Parent.Rank = rank;
            if (insert)
            {
                // The list's Line is advanced once per inserted row; the write that follows
                // targets the computed rank and line.
                InsertLine(rank, line);
                _Parent.Line++;
            }
            return Write(rank, line);
        }

        /// <summary>
        /// Stops at the first failing column. Reflexion (16) is written before Brillante (15), and
        /// CoefMetal is not part of the chain.
        /// </summary>
        public bool Write(int rank, int line) =>
                                WriteCodigo(rank, line) &&
                                WriteReferencia(rank, line) &&
                                WriteColor(rank, line) &&
                                WriteFichero(rank, line) &&
                                WriteAncho(rank, line) &&
                                WriteFondo(rank, line) &&
                                WriteAdjunto(rank, line) &&
                                WriteCoefEspecular(rank, line) &&
                                WriteReflexion(rank, line) &&
                                WriteBrillante(rank, line) &&
                                WriteCoefFresnel(rank, line);

        public bool WriteCodigo(int rank, int line) => WriteCodigo(_Codigo, rank, line);

        public bool WriteReferencia(int rank, int line) => WriteReferencia(_Referencia, rank, line);

        public bool WriteColor(int rank, int line) => WriteColor(_Color, rank, line);

        public bool WriteFichero(int rank, int line) => WriteFichero(_Fichero, rank, line);

        public bool WriteAncho(int rank, int line) => WriteAncho(_Ancho, rank, line);

        public bool WriteFondo(int rank, int line) => WriteFondo(_Fondo, rank, line);

        public bool WriteAdjunto(int rank, int line) => WriteAdjunto(_Adjunto, rank, line);
        
        public bool WriteCoefEspecular(int rank, int line) => WriteCoefEspecular(_CoefEspecular, rank, line);
        
        public bool WriteCoefMetal(int rank, int line) => WriteCoefMetal(_CoefMetal, rank, line);
        
        public bool WriteBrillante(int rank, int line) => WriteBrillante(_Brillante, rank, line);
        
        public bool WriteReflexion(int rank, int line) => WriteReflexion(_Reflexion, rank, line);
        
        public bool WriteCoefFresnel(int rank, int line) => WriteCoefFresnel(_CoefFresnel, rank, line);

        public bool WriteCodigo(string codigo, int rank, int line) => WriteColumn(codigo, rank, line, 0, false, false);

        public bool WriteReferencia(string referencia, int rank, int line) => WriteColumn(referencia, rank, line, 1, false, false);

        /// <summary>
        /// Builds the color text from the R, G and B strings with ColorKD and writes it to column
        /// 2.
        /// </summary>
        public bool WriteRGBColor(string R, string G, string B, int rank, int line) => WriteColor(ColorKD(R, G, B), rank, line);
        
        public bool WriteColor(string color, int rank, int line) => WriteColumn(color, rank, line, 2, false, false);

        public bool WriteFichero(string fichero, int rank, int line) => WriteColumn(fichero, rank, line, 3, false, false);

        public bool WriteAncho(string ancho, int rank, int line) => WriteColumn(ancho, rank, line, 4, false, false);

        public bool WriteFondo(string codigo, int rank, int line) => WriteColumn(codigo, rank, line, 5, false, false);

        public bool WriteAdjunto(string alto, int rank, int line) => WriteColumn(alto, rank, line, 8, false, false);
 
        public bool WriteCoefEspecular(string coefEspecular, int rank, int line) => WriteColumn(coefEspecular, rank, line, 13, false, false);

        public bool WriteCoefMetal(string coefMetal, int rank, int line) => WriteColumn(coefMetal, rank, line, 14, false, false);

        public bool WriteBrillante(string brillante, int rank, int line) => WriteColumn(brillante, rank, line, 15, false, false);

        public bool WriteReflexion(string reflexion, int rank, int line) => WriteColumn(reflexion, rank, line, 16, false, false);

        public bool WriteCoefFresnel(string coefFresnel, int rank, int line) => WriteColumn(coefFresnel, rank, line, 17, false, false);

        /// <summary>
        /// An unparsable R or G becomes 0, while an unparsable B makes the result "0".
        /// Color.FromArgb throws ArgumentException for components outside 0–255. ToOle packs the
        /// color as R + G·256 + B·65536: 10, 20, 30 give 1971210 and the text
        /// "0,1971210,0:0,0,0,1971210".
        /// </summary>
        public static string ColorKD(string R, string G, string B)
        {
            int.TryParse(R, out int iR);
            int.TryParse(G, out int iG);
            bool validB = int.TryParse(B, out int iB);
            int c = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(iR, iG, iB));
            string cs = c.ToString();
            string cr = "0";
            if(validB)
                cr = $"0,{cs},0:0,0,0,{cs}";
            return cr;
        }

        /// <summary>
        /// Returns the second comma-separated field of Color as an int, such as 1971210 for the
        /// ColorKD example. It is -1 when Color is empty or has fewer than two fields, and 0 when
        /// the second field is not a number, because TryParse resets the value on failure.
        /// </summary>
        public int ColorTextura
        {
            get
            {
                int colorTex = -1;
                string clr = _Color;
                if (!string.IsNullOrEmpty(clr))
                {
                    string[] parts = clr.MySplitAll(",", StringSplitOptions.RemoveEmptyEntries);
                    if (parts.Count() > 1)
                    {
                        int.TryParse(parts[1], out colorTex);
                    }
                }
                return colorTex;
            }
        }

        /// <summary>
        /// Converts ColorTextura back with FromOle, so 1971210 yields R 10, G 20, B 30; the -1 and
        /// 0 fallbacks are passed through unchanged.
        /// </summary>
        public System.Drawing.Color ColorRGB {
            get => System.Drawing.ColorTranslator.FromOle(ColorTextura);
        }

    }

}
