/*
 * Holds one row of a section's article table in the catalog: reference, opening direction, width,
 * depth, height, code, eco code and weight, plus optional reference and price lines split on tabs.
 * Read fills these fields from a catalog table position through the base column readers, and Write
 * sends six of them back column by column. The article reaches its catalog, block and block price
 * list only through the TablaArticulos it is given, so the parent must be set before any catalog
 * or price member is used. Prices are found lazily by matching Referencia against the block's
 * price list, and ArticuloPrecioHelper then groups that row's price columns.
 */
using KD.SDK;
using System.Linq;
using System.Collections.Generic;

namespace MelbeRo.MobiScriptHelper
{
    /// <summary>
    /// Clase que representa los artículos de una sección en un catalogo de VellerelWin (tabla de los articulos de UNA seccion).
    /// </summary>
    public class Articulo : MobiScriptTableItem
    {
        #region Propiedades del catalogo

        /// <summary>
        /// Tabla de artículos en la que esta encapsulado el articulo.
        /// </summary>
        private TablaArticulos _Parent;
        /// <summary>
        /// Setting this changes where BloquePadre, the catalog and the price lookup are taken from,
        /// but it does not add the article to the new table.
        /// </summary>
        public TablaArticulos TablaArticulosPadre
        {
            get { return _Parent; }
            set { _Parent = value; }
        }

        /// <summary>
        /// Returns null when no parent table is set, so PrecioItem can test it before searching the
        /// block's prices.
        /// </summary>
        public Bloque BloquePadre
        {
            get
            {
                Bloque blo = null;
                if (_Parent != null)
                {
                    blo = _Parent.BloquePadre;
                }

                return blo;
            }
        }

        /// <summary>
        /// Needs a parent: the catalog is taken from the parent table on every access, so
        /// ArticuloPrecio, ReadPrice and Read with prices all depend on it.
        /// </summary>
        private KD.SDK.Catalog _CurrentCatalog
        { get { return _Parent.CurrentCatalog; } }

        #endregion Propiedades del catalogo

        #region Propiedades del fichero script

        private string _Referencia;
        public string Referencia
        {
            get { return _Referencia; }
            set { _Referencia = value; }
        }

        /// <summary>
        /// Stored in the Sentido column; the method that writes it back is WriteApertura.
        /// </summary>
        private string _Sentido;
        public string Sentido
        {
            get { return _Sentido; }
            set { _Sentido = value; }
        }

        private int _Ancho;
        public int Ancho
        {
            get { return _Ancho; }
            set { _Ancho = value; }
        }

        private int _Profundidad;
        public int Profundidad
        {
            get { return _Profundidad; }
            set { _Profundidad = value; }
        }

        private int _Altura;
        public int Altura
        {
            get { return _Altura; }
            set { _Altura = value; }
        }

        private string _Codigo;
        public string Codigo
        {
            get { return _Codigo; }
            set { _Codigo = value; }
        }

        /// <summary>
        /// Propiedad que accede al codigo de ECOMOB.
        /// </summary>
        private string _CodigoEcoMob;
        /// <summary>
        /// Like Peso, this is filled by Read and by the long constructor, but Write does not write
        /// it back.
        /// </summary>
        public string CodigoEcoMob
        {
            get { return _CodigoEcoMob; }
            set { _CodigoEcoMob = value; }
        }

        private string _Peso;
        public string Peso
        {
            get { return _Peso; }
            set { _Peso = value; }
        }

        private string _Referencias;
        public string Referencias
        {
            get { return _Referencias; }
            set
            {
                // Setting the string also rebuilds ReferenciasList by splitting on tabs, e.g.
                // "A\tB\t" gives ["A", "B", ""]. The value must not be null because it is split at
                // once.
                _Referencias = value;
                //separar las referencias por tabulado y las tratamos como individuales
                _ReferenciasList = _Referencias.Split('\t').ToList();
            }
        }

        private string _Precios;
        public string Precios
        {
            get { return _Precios; }
            set
            {
                // Same rule as Referencias: PreciosList is rebuilt from the tab-separated text on
                // every assignment.
                _Precios = value;
                //separar los precios por tabulado y los tratamos como individuales
                _PreciosList = _Precios.Split('\t').ToList();
            }
        }

        /// <summary>
        /// Returns the split list once a string has been set. Otherwise it returns a new empty list
        /// on every call, and that list is not kept, so items added to it are not stored.
        /// </summary>
        private List<string> _ReferenciasList;
        public List<string> ReferenciasList
        {
            get
            {
                if (_ReferenciasList != null)
                {
                    return _ReferenciasList;
                }
                else
                {
                    return new List<string>();
                }
            }
        }

        private List<string> _PreciosList;
        public List<string> PreciosList
        {
            get
            {
                if (_PreciosList != null)
                {
                    return _PreciosList;
                }
                else
                {
                    return new List<string>();
                }
            }
        }

        private string _Descripcion;
        public string Descripcion //la larga
        {
            get
            {
                // An empty long description is filled once from the parent table's block and
                // cached, so later changes to the block's text are not seen here. This path needs
                // the parent table's BloquePadre to be non-null.
                if (string.IsNullOrEmpty(_Descripcion) && this.TablaArticulosPadre != null)//si esta vacía y tenemos padre,le pedimos la añadida en el padre del padre
                    _Descripcion = this.TablaArticulosPadre.BloquePadre.Descripcion;

                return _Descripcion;
            }
            set { _Descripcion = value; }
        }

        private string _DescripcionCorta;
        public string DescripcionCorta
        {
            get
            {
                // Same fallback as Descripcion, using the block's short text.
                if (string.IsNullOrEmpty(_DescripcionCorta) && this.TablaArticulosPadre != null) //si esta vacía y tenemos padre,le pedimos la añadida en el padre del padre
                    _DescripcionCorta = this.TablaArticulosPadre.BloquePadre.DescripcionCorta;

                return _DescripcionCorta;
            }
            set { _DescripcionCorta = value; }
        }

        private PrecioTableItem _PrecioItem;
        public PrecioTableItem PrecioItem
        {
            get
            {
                // Takes the first price entry in the block whose Referencia equals this article's.
                // When none matches, the field stays null and the search runs again on the next
                // access.
                if (_PrecioItem == null && BloquePadre != null)
                {
                    _PrecioItem = BloquePadre.Precios.Where(x => x.Referencia == this._Referencia).FirstOrDefault();
                }

                return _PrecioItem;
            }
            set { _PrecioItem = value; }
        }

        private ArticuloPrecioHelper _ArticuloPrecio;
        public ArticuloPrecioHelper ArticuloPrecio
        {
            get
            {
                // Created on first use from this article and the parent's catalog. Its constructor
                // reads PrecioItem and builds the price groups only when an entry exists. Once
                // created it is kept, even if a price entry is found later.
                if (_ArticuloPrecio == null)
                {
                    _ArticuloPrecio = new ArticuloPrecioHelper(this, _CurrentCatalog);
                }

                return _ArticuloPrecio;
            }
        }

        #endregion Propiedades del fichero script

        #region Constructora

        /// <summary>
        /// Registers itself in the parent table unless the table already holds an article with the
        /// same Referencia and Sentido. The check uses the values as they stand when the body runs,
        /// before Read or any setter has filled them.
        /// </summary>
        public Articulo(TablaArticulos parent)
            : base((KD.SDK.CatalogEnum.TableId)Tabla.Articulos, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            this._Parent = parent;
            if (!this._Parent.Where(x => x.Referencia == this.Referencia && x.Sentido == this.Sentido).Any()) //si NO existe ya ese articulo, lo añadimos
            {
                this._Parent.Add(this);
            }
        }

        /// <summary>
        /// Sets all script fields and the parent. Unlike the one-argument constructor, it does not
        /// add itself to the parent table, so the caller adds it if wanted.
        /// </summary>
        public Articulo(string referencia, string sentido, int ancho, int profundidad, int altura, string codigo, string codigoEcoMob, string peso, TablaArticulos parent)
            : base((KD.SDK.CatalogEnum.TableId)Tabla.Articulos, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            this._Referencia = referencia;
            this._Sentido = sentido;
            this._Ancho = ancho;
            this._Profundidad = profundidad;
            this._Altura = altura;
            this._Codigo = codigo;
            this._CodigoEcoMob = codigoEcoMob;
            this._Peso = peso;

            this._Parent = parent;
        }

        #endregion Constructora

        #region Metodos Read

        public void ReadByName(string referencia)
        {
            // The value found by name is passed as the line argument with rank -1, and prices are
            // not loaded.
            int rank = ReadLineRankByName(referencia);
            Read(-1, rank, false);
        }

        /// <summary>
        /// Fills the eight script fields from the given table position through the per-column
        /// readers. The default rank and line are passed through unchanged to the base readers.
        /// </summary>
        public void Read(int rank = -1, int line = -2, bool loadPrices = false)
        {
            this._Referencia = this.ReadReferencia(rank, line);
            this._Sentido = this.ReadSentido(rank, line);
            this._Ancho = this.ReadAncho(rank, line);
            this._Profundidad = this.ReadProfundidad(rank, line);
            this._Altura = this.ReadAltura(rank, line);
            this._Codigo = this.ReadCodigo(rank, line);
            this._CodigoEcoMob = this.ReadCodigoEcoMob(rank, line);
            this._Peso = this.ReadPeso(rank, line);

            // With prices, the whole Referencias and Precios lines at the same position are read
            // and split through the setters. Referencia has already been read, so the block lookup
            // below matches on the new value. This path needs BloquePadre to be non-null.
            if (loadPrices)
            {
                this.Referencias = this._CurrentCatalog.TableGetLine((KD.SDK.CatalogEnum.TableId)Tabla.Referencias, rank, line);
                this.Precios = this._CurrentCatalog.TableGetLine((KD.SDK.CatalogEnum.TableId)Tabla.Precios, rank, line);
                this._PrecioItem = this.BloquePadre.Precios.Where(x => x.Referencia == this._Referencia).FirstOrDefault();
                // The price helper is rebuilt only when a matching entry exists; otherwise any
                // earlier helper is kept as it was.
                if (this._PrecioItem != null)
                {
                    this._ArticuloPrecio = new ArticuloPrecioHelper(this, this._CurrentCatalog);
                }
            }
        }

        /// <summary>
        /// Picks one of three sources for PrecioItem: the block's loaded price list, an explicit
        /// rank, or a search by this article's reference. Unlike the PrecioItem getter, it always
        /// replaces the cached entry, and it does not rebuild ArticuloPrecio.
        /// </summary>
        public void ReadPrice(int rank = -1, int line = -2)
        {
            // si la despensa de precios actual esta cargada utilizamos esta
            if (this.BloquePadre.Precios.Any())
            {
                // When the block already has prices loaded, no catalog read is done, and a
                // reference with no match leaves PrecioItem null.
                this._PrecioItem = this.BloquePadre.Precios.Where(x => x.Referencia == this._Referencia).FirstOrDefault();
            }
            else if (rank > 0)
            {
                // No loaded prices and a positive rank: a new entry, constructed with the block's
                // price list, is read from that rank and line.
                this._PrecioItem = new PrecioTableItem(this.BloquePadre.Precios);
                this._PrecioItem.Read(rank, line, true);
            }
            else
            {
                this._PrecioItem = new PrecioTableItem(this.BloquePadre.Precios);
                // Rank 0 or below: the line is found by searching the Precios table for this
                // article's Referencia, and the line the caller passed is replaced.
                line = this._CurrentCatalog.TableGetLineRankFromName((KD.SDK.CatalogEnum.TableId)Tabla.Precios, -1, 0, _Referencia, false);
                this._PrecioItem.Read(-1, line, true);
            }
        }

        /// <summary>
        /// Each Read* method reads one column of the articles table, chosen by TableArticulosCol,
        /// at the given position. These methods do not change the fields; Read stores their
        /// results.
        /// </summary>
        public string ReadReferencia(int rank, int line)
        {
            return this.ReadColumnString(rank, line, (int)TableArticulosCol.Referencia);
        }

        public string ReadSentido(int rank, int line)
        {
            return this.ReadColumnString(rank, line, (int)TableArticulosCol.Sentido);
        }

        /// <summary>
        /// Width, depth and height go through the integer column reader; the other columns are read
        /// as strings.
        /// </summary>
        public int ReadAncho(int rank, int line)
        {
            return this.ReadColumnInt(rank, line, (int)TableArticulosCol.Ancho);
        }

        public int ReadProfundidad(int rank, int line)
        {
            return this.ReadColumnInt(rank, line, (int)TableArticulosCol.Profundidad);
        }

        public int ReadAltura(int rank, int line)
        {
            return this.ReadColumnInt(rank, line, (int)TableArticulosCol.Altura);
        }

        public string ReadCodigo(int rank, int line)
        {
            return this.ReadColumnString(rank, line, (int)TableArticulosCol.Codigo);
        }

        public string ReadCodigoEcoMob(int rank, int line)
        {
            return this.ReadColumnString(rank, line, (int)TableArticulosCol.CodigoEcomob);
        }

        public string ReadPeso(int rank, int line)
        {
            return this.ReadColumnString(rank, line, (int)TableArticulosCol.Peso);
        }

        #endregion Metodos Read

        #region Metodos Write

        /// <summary>
        /// Writes six columns in this order: Referencia, Sentido, Ancho, Profundidad, Altura,
        /// Codigo. The &amp;&amp; chain stops at the first failed write and returns false, and the
        /// columns before it stay written. CodigoEcoMob and Peso are not written.
        /// </summary>
        public bool Write(int rank, int linea)
        {
            return this.WriteReferencia(rank, linea)
            && this.WriteApertura(rank, linea)
            && this.WriteAncho(rank, linea)
            && this.WriteProfundidad(rank, linea)
            && this.WriteAltura(rank, linea)
            && this.WriteCodigo(rank, linea);
        }

        public bool WriteReferencia(int rank, int line)
        {
            return this.WriteReferencia(this._Referencia, rank, line);
        }

        /// <summary>
        /// Passes Sentido to the WriteApertura overload, which targets the Sentido column.
        /// </summary>
        public bool WriteApertura(int rank, int line)
        {
            return this.WriteApertura(this._Sentido, rank, line);
        }

        public bool WriteCodigo(int rank, int line)
        {
            return this.WriteCodigo(this._Codigo, rank, line);
        }

        public bool WriteAncho(int rank, int line)
        {
            return this.WriteAncho(this._Ancho, rank, line);
        }

        public bool WriteProfundidad(int rank, int line)
        {
            return WriteProfundidad(this._Profundidad, rank, line);
        }

        public bool WriteAltura(int rank, int line)
        {
            return this.WriteAltura(this._Altura, rank, line);
        }

        /// <summary>
        /// Metodo que reescribe el campo referencia(L,V,R,L14,...) en la linea indicada.
        /// </summary>
        /// <param name="referencia">El que queremos poner</param>
        /// <param name="rank"></param>
        /// <param name="line"></param>
        /// <returns></returns>
        public bool WriteReferencia(string referencia, int rank, int line)
        {
            return this.WriteColumn(referencia, rank, line, (int)TableArticulosCol.Referencia);
        }

        /// <summary>
        /// Metodo que reescribe el campo codigo en la linea indicada.
        /// </summary>
        /// <param name="referencia">El que queremos poner</param>
        /// <param name="rank"></param>
        /// <param name="line"></param>
        /// <returns></returns>
        public bool WriteCodigo(string referencia, int rank, int line)
        {
            return this.WriteColumn(referencia, rank, line, (int)TableArticulosCol.Codigo);
        }

        /// <summary>
        /// Metodo que reescribe el campo apertura(Izquierda,derecha,reversible,L,D,...) en la linea indicada.
        /// </summary>
        /// <param name="apertura"></param>
        /// <param name="rank"></param>
        /// <param name="line"></param>
        /// <returns></returns>
        public bool WriteApertura(string apertura, int rank, int line)
        {
            return this.WriteColumn(apertura, rank, line, (int)TableArticulosCol.Sentido);
        }

        /// <summary>
        /// Metodo que reescribe el campo anchoArticulo en la linea indicada.
        /// </summary>
        /// <param name="ancho"></param>
        /// <param name="rank"></param>
        /// <param name="line"></param>
        /// <returns></returns>
        public bool WriteAncho(int ancho, int rank, int line)
        {
            // Integers are stored as text, e.g. a width of 600 is written as "600".
            return this.WriteColumn(ancho.ToString(), rank, line, (int)TableArticulosCol.Ancho);
        }

        /// <summary>
        /// Metodo que reescribe el campo ProfundiadArticulo en la linea indicada.
        /// </summary>
        /// <param name="prof"></param>
        /// <param name="rank"></param>
        /// <param name="line"></param>
        /// <returns></returns>
        public bool WriteProfundidad(int prof, int rank, int line)
        {
            return this.WriteColumn(prof.ToString(), rank, line, (int)TableArticulosCol.Profundidad);
        }

        /// <summary>
        /// Metodo que reescribe el campo Altura en la linea indicada.
        /// </summary>
        /// <param name="altura"></param>
        /// <param name="rank"></param>
        /// <param name="line"></param>
        /// <returns></returns>
        public bool WriteAltura(int altura, int rank, int line)
        {
            return this.WriteColumn(altura.ToString(), rank, line, (int)TableArticulosCol.Altura);
        }

        #endregion Metodos Write
    }
}
