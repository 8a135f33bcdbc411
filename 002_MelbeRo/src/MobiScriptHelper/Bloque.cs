/*
 * Holds one row of the catalog's block table. Its fields match columns 0 to 8 of that row and are
 * read and written through the base table item's column helpers at a (rank, line) position. Read
 * fills every field. Write writes back all fields except the installation type (column 4), and
 * stops at the first column that fails. Each block owns an article table, and the second and third
 * constructors also give it a price table; both are built from the parent block table's
 * application, file and key. LoadArticulos reads NBloques consecutive article lines starting at
 * RankArticulos, so RankArticulos must be set before LoadArticulos is called.
 */
using KD.SDK;
using System;

namespace MelbeRo.MobiScriptHelper
{
    public class Bloque : MelbeRo.MobiScriptHelper.MobiScriptTableItem
    {
        /// <summary>
        /// Block table this row belongs to; it supplies the catalog, application, file and key to
        /// the constructors. WriteByCodigo stores the looked-up line rank in its Rank.
        /// </summary>
        private TablaBloques _Parent;

        private TablaArticulos _Articulos;

        private TablaPrecios _Precios;

        private string _Codigo;

        private string _Script;

        private string _Referencia;

        /// <summary>
        /// Comes from column 3 of the row. LoadArticulos uses it as the number of article lines to
        /// read, so it must match the block's article count.
        /// </summary>
        private int _NBloques;

        /// <summary>
        /// Set to 0 or 1 by ReadTipoInstalacionInt from the text in column 4; the third constructor
        /// leaves it at 0.
        /// </summary>
        private int _TipoInstalacionInt;

        private string _TipoInstalacion;

        private int _AlturaInstal;

        private string _Tarificacion;

        private string _Familia;

        private string _DescripcionLarga;

        public const string FACTURACION_NO_FACTURADO = "-1";

        public const string FACTURACION_UNIDAD = "0";

        public const string FACTURACION_SUPERFICIE = "38";

        /// <summary>
        /// Starts at -1 and must be set to the block's first article line before LoadArticulos is
        /// called, because that method reads lines RankArticulos + i.
        /// </summary>
        private int _RankArticulos = -1;

        /// <summary>
        /// Starts at -1, meaning "not counted yet"; NArticulos fills it on first use.
        /// </summary>
        private int _NArticulos = -1;

        /// <summary>
        /// Caches the article list count on the first read. Articles added afterwards do not change
        /// the value returned.
        /// </summary>
        public int NArticulos
        {
            get
            {
                if (this._NArticulos < 0)
                {
                    this._NArticulos = this._Articulos.Count;
                }
                return this._NArticulos;
            }
        }

        public string Tarificacion
        {
            get
            {
                return this._Tarificacion;
            }
        }

        public string Codigo
        {
            get
            {
                return this._Codigo;
            }
            set
            {
                this._Codigo = value;
            }
        }

        public int AlturaInstal
        {
            get
            {
                return this._AlturaInstal;
            }
            set
            {
                this._AlturaInstal = value;
            }
        }

        public int RankArticulos
        {
            get
            {
                return this._RankArticulos;
            }
            set
            {
                this._RankArticulos = value;
            }
        }

        public int NBloques
        {
            get
            {
                return this._NBloques;
            }
            set
            {
                this._NBloques = value;
            }
        }

        public MelbeRo.MobiScriptHelper.TablaArticulos Articulos
        {
            get
            {
                return this._Articulos;
            }
            set
            {
                this._Articulos = value;
            }
        }

        /// <summary>
        /// Reads and writes _Referencia, the text from column 2 of the row, so the short
        /// description and the reference are the same field.
        /// </summary>
        public string DescripcionCorta
        {
            get
            {
                return this._Referencia;
            }
            set
            {
                this._Referencia = value;
            }
        }

        public string Descripcion
        {
            get
            {
                return this._DescripcionLarga;
            }
            set
            {
                this._DescripcionLarga = value;
            }
        }

        public string Script
        {
            get
            {
                return this._Script;
            }
            set
            {
                this._Script = value;
            }
        }

        public string Familia
        {
            get
            {
                return this._Familia;
            }
            set
            {
                this._Familia = value;
            }
        }

        public MelbeRo.MobiScriptHelper.TablaBloques Parent
        {
            get
            {
                return this._Parent;
            }
            set
            {
                this._Parent = value;
            }
        }

        public int TipoInstalacionInt
        {
            get
            {
                return this._TipoInstalacionInt;
            }
            set
            {
                this._TipoInstalacionInt = value;
            }
        }

        public MelbeRo.MobiScriptHelper.TablaPrecios Precios
        {
            get
            {
                return this._Precios;
            }
            set
            {
                this._Precios = value;
            }
        }

        /// <summary>
        /// This constructor does not create a price table, so Precios stays null until someone
        /// assigns it.
        /// </summary>
        public Bloque(MelbeRo.MobiScriptHelper.TablaBloques parent) : base(CatalogEnum.TableId.eTId_Blocs, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            this._Parent = parent;
            this._Articulos = new MelbeRo.MobiScriptHelper.TablaArticulos(this._Parent.CurrentAppli, this._Parent.FicheroCatalogo, this._Parent.ClaveCatalogo, this);
        }

        /// <summary>
        /// The base item uses the given file and key, but the price and article tables are still
        /// built from the parent's file and key.
        /// </summary>
        public Bloque(MelbeRo.MobiScriptHelper.TablaBloques parent, string ficheroCatalogo, string claveCatalogo) : base(CatalogEnum.TableId.eTId_Blocs, parent.CurrentCatalog, ficheroCatalogo, claveCatalogo)
        {
            this._Parent = parent;
            this._Precios = new MelbeRo.MobiScriptHelper.TablaPrecios(parent.CurrentAppli, parent.FicheroCatalogo, parent.ClaveCatalogo, this);
            this._Articulos = new MelbeRo.MobiScriptHelper.TablaArticulos(parent.CurrentAppli, parent.FicheroCatalogo, parent.ClaveCatalogo, this);
        }

        /// <summary>
        /// Fills the fields from the arguments without reading the catalog. TipoInstalacionInt is
        /// not set here and keeps its default of 0.
        /// </summary>
        public Bloque(string code, string script, string reference, int nBlocks, string instalType, int alturaInstal, string tarificacion, string familia, string longDescription, MelbeRo.MobiScriptHelper.TablaBloques parent) : base(CatalogEnum.TableId.eTId_Blocs, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            this._Codigo = code;
            this._Script = script;
            this._Referencia = reference;
            this._NBloques = nBlocks;
            this._TipoInstalacion = instalType;
            this._AlturaInstal = alturaInstal;
            this._Tarificacion = tarificacion;
            this._Familia = familia;
            this._DescripcionLarga = longDescription;
            this._Parent = parent;
            this._Precios = new MelbeRo.MobiScriptHelper.TablaPrecios(parent.CurrentAppli, parent.FicheroCatalogo, parent.ClaveCatalogo, this);
            this._Articulos = new MelbeRo.MobiScriptHelper.TablaArticulos(parent.CurrentAppli, parent.FicheroCatalogo, parent.ClaveCatalogo, this);
        }

        /// <summary>
        /// Reads each column into its field at the given position; the defaults -1 and -2 are
        /// passed unchanged to the base readers. Column 4 is read twice: once as text and once
        /// inside ReadTipoInstalacionInt.
        /// </summary>
        public void Read(int rank = -1, int line = -2)
        {
            this._Codigo = this.ReadCodigo(rank, line);
            this._Script = this.ReadScript(rank, line);
            this._Referencia = this.ReadReferencia(rank, line);
            this._NBloques = this.ReadNBloques(rank, line);
            this._TipoInstalacion = this.ReadTipoInstalacion(rank, line);
            this._TipoInstalacionInt = this.ReadTipoInstalacionInt(rank, line);
            this._AlturaInstal = this.ReadAlturaInstal(rank, line);
            this._Tarificacion = this.ReadTarifacion(rank, line);
            this._Familia = this.ReadFamilia(rank, line);
            this._DescripcionLarga = this.ReadDescripcionLarga(rank, line);
        }

        /// <summary>
        /// Walks sections and their blocks, summing each block's article count until the running
        /// total passes the article rank. Example: counts 3 and 4 give totals 3 then 7, so rank 5
        /// lands in the second block.
        /// </summary>
        /// <summary>
        /// True cuando el código del bloque es de un especial de ese tipo: el código hasta su primer
        /// "_", y como mucho sus tres primeras letras, es el tipo ("NL_T" es de tipo "NL", "NLRT" de
        /// "NLR").
        /// </summary>
        public bool BloqueCheckTipoEspecial(string especial)
        {
            // A null code is treated as empty, so it can match only an empty especial.
            string tipo = this._Codigo ?? "";
            if (tipo.Contains("_"))
            {
                tipo = tipo.Substring(0, tipo.IndexOf("_"));
            }
            // Example: code "NLRT_X" is cut at "_" to "NLRT", then to its first three letters
            // "NLR", and that is compared with especial.
            return (tipo.Length > 3 ? tipo.Substring(0, 3) : tipo) == especial;
        }

        /// <summary>
        /// Stores the section found as Rank and the block found as Line before reading, so later
        /// writes go to that same row. If rank is at or past the total article count, the loops run
        /// out and the last block visited is loaded; a catalog with no blocks reads position (0,
        /// 0).
        /// </summary>
        public void LoadFromArticleRank(int rank)
        {
            // Number of sections, counted as lines in the file table.
            int catalogo = base.CurrentCatalog.TableGetLinesNb(CatalogEnum.TableId.eTId_Files, -1);
            int articulosAcumulados = 0;
            int seccion = 0;
            int bloque = 0;

            // Bucle inicial para cargar las secciones y bloques correspondientes
            for (int secc = 0; secc < catalogo; secc++)
            {
                int numBloques;
                // Column 2 of a section row gives its block count. Text that does not parse leaves
                // 0, and the section is skipped.
                int.TryParse(base.CurrentCatalog.TableGetLineInfo(CatalogEnum.TableId.eTId_Files, -1, secc, 2), out numBloques);
                for (int block = 0; block < numBloques; block++)
                {
                    seccion = secc;
                    bloque = block;

                    // Cargar el número de artículos de cada bloque
                    int tmpNArticulos;
                    // Column 3 of the block row is its article count, the same column ReadNBloques
                    // reads.
                    int.TryParse(base.CurrentCatalog.TableGetLineInfo(CatalogEnum.TableId.eTId_Blocs, seccion, bloque, 3), out tmpNArticulos);
                    articulosAcumulados += tmpNArticulos;

                    // Si alcanzamos el rango objetivo, salimos de los bucles
                    if (articulosAcumulados > rank)
                    {
                        break;
                    }
                }
                // A second check is needed because the inner break leaves only the block loop.
                if (articulosAcumulados > rank)
                {
                    break;
                }
            }

            // Ajustamos el rango y la línea del bloque encontrado
            this.Rank = seccion;
            this.Line = bloque;
            this.Read(seccion, bloque);
        }


        /// <summary>
        /// Empties the article list (and the price list when prices are loaded) and reads the
        /// block's article lines again. It relies on RankArticulos and NBloques having been set,
        /// for example by Read.
        /// </summary>
        public void LoadArticulos(bool loadPrices = false)
        {
            this._Articulos.Clear();
            if (loadPrices)
            {
                // Prices are cleared only when they are being reloaded, so a call without prices
                // keeps the previous price list.
                this._Precios.Clear();
            }
            for (int i = 0; i < this._NBloques; i++)
            {
                MelbeRo.MobiScriptHelper.Articulo articulo = new MelbeRo.MobiScriptHelper.Articulo(this._Articulos);
                articulo.Read(-1, this.RankArticulos + i, loadPrices);
                if (loadPrices)
                {
                    MelbeRo.MobiScriptHelper.PrecioTableItem articuloPrecio = new MelbeRo.MobiScriptHelper.PrecioTableItem(this._Precios);
                    articuloPrecio.Read(-1, this.RankArticulos + i);
                    this._Precios.Add(articuloPrecio);
                    // Inicializa is called only for articles that have a price item.
                    if (articulo.PrecioItem != null)
                    {
                        articulo.ArticuloPrecio.Inicializa();
                    }
                }
            }
        }

        public string ReadCodigo(int rank, int line)
        {
            return base.ReadColumnString(rank, line, 0);
        }

        public string ReadScript(int rank, int line)
        {
            return base.ReadColumnString(rank, line, 1);
        }

        public string ReadReferencia(int rank, int line)
        {
            return base.ReadColumnString(rank, line, 2);
        }

        public int ReadNBloques(int rank, int line)
        {
            return base.ReadColumnInt(rank, line, 3);
        }

        /// <summary>
        /// Maps the free-text installation type to 0 or 1.
        /// </summary>
        public int ReadTipoInstalacionInt(int rank, int line)
        {
            string tipoInstalacion = this.ReadTipoInstalacion(rank, line);
            int r = -1;
            string valorInstal = tipoInstalacion.ToLower();
            // Only "1" or "debajo", in any letter case, give 1. Any other text gives 0, including
            // "0", "encima", "sobre" and unknown words. Example: "Debajo" gives 1 and "lateral"
            // gives 0.
            if (valorInstal == "0" || valorInstal == "encima" || valorInstal == "sobre" || (!(valorInstal == "1") && !(valorInstal == "debajo")))
            {
                r = 0;
            }
            else
            {
                r = 1;
            }
            return r;
        }

        public string ReadTipoInstalacion(int rank, int line)
        {
            return base.ReadColumnString(rank, line, 4);
        }

        public int ReadAlturaInstal(int rank, int line)
        {
            return base.ReadColumnInt(rank, line, 5);
        }

        public string ReadTarifacion(int rank, int line)
        {
            return base.ReadColumnString(rank, line, 6);
        }

        public string ReadFamilia(int rank, int line)
        {
            return base.ReadColumnString(rank, line, 7);
        }

        public string ReadDescripcionLarga(int rank, int line)
        {
            return base.ReadColumnString(rank, line, 8);
        }

        /// <summary>
        /// Finds the line that holds this code and stores its rank in the parent. If that rank is 0
        /// or less and the row at (rank, line) has a different code, it inserts a new line and
        /// points this item at it. It then writes every column to (rank, line).
        /// </summary>
        public bool WriteByCodigo(int rank, int line)
        {
            this._Parent.Rank = base.LineRank(this._Codigo, rank, line);
            if (this._Parent.Rank <= 0 && this.ReadColumnString(rank, line, 0) != this._Codigo)
            {
                line = base.InsertLine(rank, line);
                this.Rank = rank;
                this.Line = line;
            }
            return this.Write(rank, line);
        }

        public bool Write(int rank, int line, bool insert = false)
        {
            // Codes longer than 10 characters go through truncation in WriteCode. Truncation drops
            // only the first character and changes _Codigo itself, so a 12-character code is
            // written as 11 characters.
            bool truncCode = this._Codigo.Length > 10;
            // The line is inserted before writing so the column writes land on the new line; they
            // still go to the line number that was passed in.
            if (insert)
            {
                base.InsertLine(rank, line);
            }
            // The && chain writes columns 0, 1, 2, 3, 5, 6, 7 and 8 in that order and stops at the
            // first write that returns false. Columns written before the failure keep their new
            // values.
            return this.WriteCode(rank, line, truncCode) && this.WriteScript(rank, line) && this.WriteReference(rank, line) && this.WriteNBloqs(rank, line) && this.WriteAlturaInstal(rank, line) && this.WriteTarifacion(rank, line) && this.WriteFamilia(rank, line) && this.WriteLongDescription(rank, line);
        }

        /// <summary>
        /// With truncation the stored code is shortened before writing, so calling this again
        /// shortens it again.
        /// </summary>
        public bool WriteCode(int rank, int line, bool truncateCode = false)
        {
            if (truncateCode)
            {
                this._Codigo = this._Codigo.Substring(1);
            }
            return this.WriteCode(this._Codigo, rank, line);
        }

        public bool WriteScript(int rank, int line)
        {
            return this.WriteScript(this._Script, rank, line);
        }

        public bool WriteReference(int rank, int line)
        {
            return this.WriteReference(this._Referencia, rank, line);
        }

        public bool WriteNBloqs(int rank, int line)
        {
            return this.WriteNBloqs(this._NBloques, rank, line);
        }

        public bool WriteAlturaInstal(int rank, int line)
        {
            return this.WriteAlturaInstal(this._AlturaInstal, rank, line);
        }

        public bool WriteTarifacion(int rank, int line)
        {
            return this.WriteTarifacion(this._Tarificacion, rank, line);
        }

        public bool WriteFamilia(int rank, int line)
        {
            return this.WriteFamilia(this._Familia, rank, line);
        }

        public bool WriteLongDescription(int rank, int line)
        {
            // Writes the long description straight to column 8.
            return this.WriteColumn(this._DescripcionLarga, rank, line, 8, false, false);
        }

        /// <summary>
        /// Writes the given value to column 0. The value overloads below each write to one fixed
        /// column: 1 script, 2 reference, 3 count, 5 height, 6 tarification, 7 family, 8 long
        /// description.
        /// </summary>
        public bool WriteCode(string code, int rank, int line)
        {
            return this.WriteColumn(code, rank, line, 0, false, false);
        }

        public bool WriteScript(string script, int rank, int line)
        {
            return this.WriteColumn(script, rank, line, 1, false, false);
        }

        public bool WriteReference(string reference, int rank, int line)
        {
            return this.WriteColumn(reference, rank, line, 2, false, false);
        }

        /// <summary>
        /// Counts and heights are written as their ToString text.
        /// </summary>
        public bool WriteNBloqs(int nBlocks, int rank, int line)
        {
            return this.WriteColumn(nBlocks.ToString(), rank, line, 3, false, false);
        }

        public bool WriteAlturaInstal(int alturaInstal, int rank, int line)
        {
            return this.WriteColumn(alturaInstal.ToString(), rank, line, 5, false, false);
        }

        public bool WriteTarifacion(string tarifacion, int rank, int line)
        {
            return this.WriteColumn(tarifacion, rank, line, 6, false, false);
        }

        public bool WriteFamilia(string familia, int rank, int line)
        {
            return this.WriteColumn(familia, rank, line, 7, false, false);
        }

        public bool WriteLongDescription(string longDesc, int rank, int line)
        {
            return this.WriteColumn(longDesc, rank, line, 8, false, false);
        }

        /// <summary>
        /// Adds the article to the list and then writes the last article of the list at (rank,
        /// linea). Nothing happens when the block has no article table.
        /// </summary>
        public void AddWriteArticulo(string referencia, string sentido, int ancho, int profundidad, int altura, int rank, int linea)
        {
            if (this._Articulos != null)
            {
                this.AddArticulo(referencia, sentido, ancho, profundidad, altura);
                this._Articulos.Last().Write(rank, linea);
            }
        }

        public void AddArticulo(string referencia, string sentido, int ancho, int profundidad, int altura)
        {
            if (this._Articulos != null)
            {
                this._Articulos.Add(referencia, sentido, ancho, profundidad, altura);
            }
        }

        /// <summary>
        /// Returns null when the block has no article table.
        /// </summary>
        public MelbeRo.MobiScriptHelper.Articulo LastArticulo()
        {
            {
                if (this._Articulos != null)
                {
                    return this._Articulos.Last();
                }
                return null;
            }
        }
    }
}
