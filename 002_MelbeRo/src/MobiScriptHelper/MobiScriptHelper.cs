/*
 * Maps rows of several catalog tables onto in-memory objects: model finishes in MATERIAL, finish
 * types in TIPOACABADO, prices in TUNOPRECIO and 2D primitives in TPRIMITIVA. Each row class
 * derives from MobiScriptTableItem and hands its parent collection's catalog, catalog file and key
 * to the base constructor, so a parent must exist before any item is built. Read methods fill
 * fields column by column through the inherited column readers, and Write methods go the other
 * way. The WriteByReferencia methods first locate or insert the target line by reference. The
 * List-derived table classes carry the catalog context, and the finish-type table also loads its
 * lines and caches their count.
 */
using System.Linq;
using System.Collections.Generic;
using System.Windows.Forms;
using KD.SDK;
using TableId = KD.SDK.CatalogEnum.TableId;

namespace MelbeRo.MobiScriptHelper
{
    /// <summary>
    /// One MATERIAL row. Read maps columns 0 to 6 and 12 to 19 into fields, while columns 7 to 11
    /// are neither read nor written by this class. Write stores Codigo onward but not Modelo or
    /// Cod, which are only read.
    /// </summary>
    public class ModeloAcabado : MobiScriptTableItem
    {
        /// <summary>
        /// Table that supplies catalog, file and key; every constructor sets it.
        /// </summary>
        TablaModeloAcabado _Parent;
        /// <summary>
        /// Set only by the two constructors that take a ModeloTipoAcabado; otherwise it stays null.
        /// </summary>
        ModeloTipoAcabado _ParentTipoAcabado;
        string _Modelo;
		string _Cod;
        string _Codigo;
        string _Referencia;
        int _Colorido1;
        int _Colorido2;
        int _Colorido3;
        bool _PrecioArticulo;
        double _Precio;
        int _Tarifacion;
        bool _Anyadir;
        bool _Hilo;
        int _TipoAcabado1;
        int _TipoAcabado2;
        int _TipoAcabado3;
        /// <summary>
        /// Not filled by Read or by any constructor; only the ModeloCodigo setter assigns it.
        /// </summary>
        string _ModeloCodigo;


        public string Modelo
		{
			get { return _Modelo; }
			set { _Modelo = value; }
		}
        public string ModeloCodigo
        {
            get { return _ModeloCodigo; }
            set { _ModeloCodigo = value; }
        }
		public string Cod
        {
			get { return _Cod; }
			set { _Cod = value; }
        }
		public string Codigo {
			get { return _Codigo; }
			set { _Codigo = value; }
		}
		public string Referencia {
			get { return _Referencia; }
			set { _Referencia = value; }
		}
		public int Colorido1 {
			get { return _Colorido1; }
			set { _Colorido1 = value; }
		}
        public int Colorido2 {
			get { return _Colorido2; }
			set { _Colorido2 = value; }
		}
        public int Colorido3 {
			get { return _Colorido3; }
			set { _Colorido3 = value; }
		}
        public bool PrecioArticulo {
			get { return _PrecioArticulo; }
			set { _PrecioArticulo = value; }
		}
        public double Precio {
			get { return _Precio; }
			set { _Precio = value; }
		}
        public int Tarifacion {
			get { return _Tarifacion; }
			set { _Tarifacion = value; }
		}
        public bool Anyadir {
			get { return _Anyadir; }
			set { _Anyadir = value; }
		}
        public bool Hilo {
			get { return _Hilo; }
			set { _Hilo = value; }
		}
        public int TipoAcabado1 {
			get { return _TipoAcabado1; }
			set { _TipoAcabado1 = value; }
		}
        public int TipoAcabado2 {
			get { return _TipoAcabado2; }
			set { _TipoAcabado2 = value; }
		}
        public int TipoAcabado3 {
			get { return _TipoAcabado3; }
			set { _TipoAcabado3 = value; }
		}
		
        /// <summary>
        /// Builds an empty row bound to parent. parent must be non-null because its catalog, file
        /// and key are read in the base call before the body runs. Fields keep their defaults until
        /// Read is called.
        /// </summary>
        public ModeloAcabado(TablaModeloAcabado parent) :
            base(TableId.MATERIAL, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo) {
            _Parent = parent;
        }

        /// <summary>
        /// Fills every writable field from the arguments so Write or WriteByReferencia can store a
        /// new row without a prior Read; Modelo, Cod and ModeloCodigo stay null.
        /// </summary>
        public ModeloAcabado(string codigo, string referencia, int colorido1, int colorido2, int colorido3, bool precioArticulo, double precio, int tarifacion, bool anyadir, bool hilo, int tipoAcabado1, int tipoAcabado2,
            int tipoAcabado3, TablaModeloAcabado parent) :
            base(TableId.MATERIAL, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo) {
            _Parent = parent;
            _Codigo = codigo;
            _Referencia = referencia;
            _Colorido1 = colorido1;
            _Colorido2 = colorido2;
            _Colorido3 = colorido3;
            _PrecioArticulo = precioArticulo;
            _Precio = precio;
            _Tarifacion = tarifacion;
            _Anyadir = anyadir;
            _Hilo = hilo;
            _TipoAcabado1 = tipoAcabado1;
            _TipoAcabado2 = tipoAcabado2;
            _TipoAcabado3 = tipoAcabado3;
        }

        /// <summary>
        /// Same as the first constructor, but also records the finish-type row this finish belongs
        /// to.
        /// </summary>
        public ModeloAcabado(TablaModeloAcabado parent, ModeloTipoAcabado tipoAcabado) :
            base(TableId.MATERIAL, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo) {
            _Parent = parent;
            _ParentTipoAcabado = tipoAcabado;
        }

        /// <summary>
        /// Full-value constructor that additionally keeps the owning finish-type row.
        /// </summary>
        public ModeloAcabado(string codigo, string referencia, int colorido1, int colorido2, int colorido3, bool precioArticulo, double precio, int tarifacion, bool anyadir, bool hilo, int tipoAcabado1, int tipoAcabado2,
            int tipoAcabado3, TablaModeloAcabado parent, ModeloTipoAcabado tipoAcabado) :
            base(TableId.MATERIAL, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo) {
            _Parent = parent;
            _Codigo = codigo;
            _Referencia = referencia;
            _Colorido1 = colorido1;
            _Colorido2 = colorido2;
            _Colorido3 = colorido3;
            _PrecioArticulo = precioArticulo;
            _Precio = precio;
            _Tarifacion = tarifacion;
            _Anyadir = anyadir;
            _Hilo = hilo;
            _TipoAcabado1 = tipoAcabado1;
            _TipoAcabado2 = tipoAcabado2;
            _TipoAcabado3 = tipoAcabado3;
            _ParentTipoAcabado = tipoAcabado;
        }

        /// <summary>
        /// Loads each field from the row at rank and line. The defaults -1 and -2 are passed
        /// unchanged to the inherited readers, which decide what those values select. Column
        /// layout: 0 Modelo, 1 Cod, 2 Codigo, 3 Referencia, 4 to 6 colours, 12 to 16 price and
        /// flags, 17 to 19 finish types.
        /// </summary>
        public void Read(int rank = -1, int line = -2)
        {
            _Modelo = ReadModelo(rank, line);
            _Cod = ReadCod(rank, line);
            // Codigo has no ReadCodigo helper, so column 2 is read directly here.
            _Codigo = ReadColumnString(rank, line, 2);
            _Referencia = ReadReferencia(rank, line);
            _Colorido1 = ReadColorido1(rank, line);
            _Colorido2 = ReadColorido2(rank, line);
            _Colorido3 = ReadColorido3(rank, line);
            _PrecioArticulo = ReadPrecioArticulo(rank, line);
            _Precio = ReadPrecio(rank, line);
            _Tarifacion = ReadTarifacion(rank, line);
            _Anyadir = ReadAnyadir(rank, line);
            _Hilo = ReadHilo(rank, line);
            _TipoAcabado1 = ReadTipoAcabado1(rank, line);
            _TipoAcabado2 = ReadTipoAcabado2(rank, line);
            _TipoAcabado3 = ReadTipoAcabado3(rank, line);
        }

        public string ReadModelo(int rank, int line)
        {
            return ReadColumnString(rank, line, 0);
        }

		public string ReadCod(int rank, int line)
        {
            return ReadColumnString(rank, line, 1);
        }
        
        public string ReadReferencia(int rank, int line)
        {
            return ReadColumnString(rank, line, 3);
        }

        public int ReadColorido1(int rank, int line)
        {
            return ReadColumnInt(rank, line, 4);
        }
        public int ReadColorido2(int rank, int line)
        {
            return ReadColumnInt(rank, line, 5);
        }
        public int ReadColorido3(int rank, int line)
        {
            return ReadColumnInt(rank, line, 6);
        }

        /// <summary>
        /// Columns 7 to 11 are skipped between the third colour and this flag.
        /// </summary>
        public bool ReadPrecioArticulo(int rank, int line)
        {
            return ReadColumnBool(rank, line, 12);
        }
        public double ReadPrecio(int rank, int line)
        {
            return ReadColumnDouble(rank, line, 13);
        }
        public int ReadTarifacion(int rank, int line)
        {
            return ReadColumnInt(rank, line, 14);
        }
        public bool ReadAnyadir(int rank, int line)
        {
            return ReadColumnBool(rank, line, 15);
        }
        public bool ReadHilo(int rank, int line)
        {
            return ReadColumnBool(rank, line, 16);
        }
        public int ReadTipoAcabado1(int rank, int line)
        {
            return ReadColumnInt(rank, line, 17);
        }
        public int ReadTipoAcabado2(int rank, int line)
        {
            return ReadColumnInt(rank, line, 18);
        }
        public int ReadTipoAcabado3(int rank, int line)
        {
            return ReadColumnInt(rank, line, 19);
        }


        /// <summary>
        /// Finds the row whose reference matches Referencia. A new line is inserted only when the
        /// lookup returns a line of zero or less and the reference column there does not hold
        /// Referencia. The fields are then written into the row that was found or inserted.
        /// </summary>
        public bool WriteByReferencia(int rank = -1, int line = -1)
        {
            int referenceLine = LineRank(Referencia, rank, line, true, false);
            if (referenceLine <= 0 && 
                ReadReferencia(referenceLine, line) != Referencia)
            {
                // The line returned by InsertLine at the caller's rank and line replaces the
                // looked-up one as the write target.
                referenceLine = InsertLine(rank, line);
            }
            // The found or inserted line is passed as lineN with the caller's rank; when both are
            // negative, Write falls back to this item's own Rank and Line.
            return Write(rank, referenceLine);
        }        
        
        /// <summary>
        /// Writes the fields in a fixed order and stops at the first writer that returns false,
        /// because the &amp;&amp; chain short-circuits; later columns are then left untouched. The
        /// colour and finish-type writers always return true, so only Codigo, Referencia and the
        /// price and flag columns can end the chain early.
        /// </summary>
        public bool Write(int rankN = -1, int lineN = -1)
        {
            int rank = rankN;
            int line = lineN;
            if (rank < 0 && line < 0)
            {
                rank = Rank;
                line = Line;
            }

            return WriteCodigo(rank, line) &&
                WriteReferencia(rank, line) && 
                WriteColorido1(rank, line) &&
                WriteColorido2(rank, line) &&
                WriteColorido3(rank, line) &&
                WritePrecioArticulo(rank, line) &&
                WritePrecio(rank, line) &&
                WriteTarifacion(rank, line) &&
                WriteAnyadir(rank, line) &&
                WriteHilo(rank, line) &&
                WriteTipoAcabado1(rank, line) &&
                WriteTipoAcabado2(rank, line) &&
                WriteTipoAcabado3(rank, line);
        }
        /// <summary>
        /// These field writers forward the current field value to the value overloads further down,
        /// which pick the column.
        /// </summary>
        public bool WriteCodigo(int rank, int line)
        {
            return WriteCodigo(_Codigo, rank, line);
        }
        public bool WriteReferencia(int rank, int line)
        {
            return WriteReferencia(_Referencia, rank, line);
        }
        public bool WriteColorido1(int rank, int line)
        {
            // The result of WriteColumnWithOutError is not used; this method reports true whatever
            // happens, so it never halts Write's chain.
            WriteColumnWithOutError(Colorido1.ToString(), rank, line, 4, false, false);
            return true;
        }
        public bool WriteColorido2(int rank, int line)
        {
            WriteColumnWithOutError(Colorido2.ToString(), rank, line, 5, false, false);
            return true;
        }
        public bool WriteColorido3(int rank, int line)
        {
            WriteColumnWithOutError(Colorido3.ToString(), rank, line, 6, false, false);
            return true;
        }

        public bool WritePrecioArticulo(int rank, int line)
        {
            return WritePrecioArticulo(_PrecioArticulo, rank, line);
        }
        public bool WritePrecio(int rank, int line)
        {
            return WritePrecio(_Precio, rank, line);
        }
        public bool WriteTarifacion(int rank, int line)
        {
            return WriteTarifacion(_Tarifacion, rank, line);
        }
        public bool WriteAnyadir(int rank, int line)
        {
            return WriteAnyadir(_Anyadir, rank, line);
        }
        public bool WriteHilo(int rank, int line)
        {
            return WriteHilo(_Hilo, rank, line);
        }
        public bool WriteTipoAcabado1(int rank, int line)
        {
            // Same pattern as the colour writers: column 17 is written and true is returned
            // unconditionally.
            WriteColumnWithOutError(TipoAcabado1.ToString(), rank, line, 17, false, false);
            return true;
        }
        public bool WriteTipoAcabado2(int rank, int line)
        {
            WriteColumnWithOutError(TipoAcabado2.ToString(), rank, line, 18, false, false);
            return true;
        }
        public bool WriteTipoAcabado3(int rank, int line)
        {
            WriteColumnWithOutError(TipoAcabado3.ToString(), rank, line, 19, false, false);
            return true;
        }

        /// <summary>
        /// The value overloads write one column without touching the field. Codigo goes to column 2
        /// and Referencia to column 3, the same indices Read uses, so a round trip lands in the
        /// same cells.
        /// </summary>
        public bool WriteCodigo(string value, int rank, int line)
        {
			return WriteColumn(value, rank, line, 2, false, false);
        }
        public bool WriteReferencia(string value, int rank, int line)
        {
			return WriteColumn(value, rank, line, 3, false, false);
        }
        public bool WriteColorido1(int value, int rank, int line)
        {
            WriteColumnWithOutError(value.ToString(), rank, line, 4, false, false);
            return true;
        }
        public bool WriteColorido2(int value, int rank, int line)
        {
            WriteColumnWithOutError(value.ToString(), rank, line, 5, false, false);
            return true;
        }
        public bool WriteColorido3(int value, int rank, int line)
        {
            WriteColumnWithOutError(value.ToString(), rank, line, 6, false, false);
            return true;
        }

        /// <summary>
        /// Booleans, the price and the tariff go through the typed column writers of the base
        /// class, whose results are returned, so a failure here ends Write's chain.
        /// </summary>
        public bool WritePrecioArticulo(bool value, int rank, int line)
        {
			return WriteColumnBool(value, rank, line, 12);
        }
        public bool WritePrecio(double value, int rank, int line)
        {
			return WriteColumnDouble(value, rank, line, 13);
        }
        public bool WriteTarifacion(int value, int rank, int line)
        {
			return WriteColumnInt(value, rank, line, 14);
        }
        public bool WriteAnyadir(bool value, int rank, int line)
        {
			return WriteColumnBool(value, rank, line, 15);
        }
        public bool WriteHilo(bool value, int rank, int line)
        {
			return WriteColumnBool(value, rank, line, 16);
        }
        public bool WriteTipoAcabado1(int value, int rank, int line)
        {
            WriteColumnWithOutError(value.ToString(), rank, line, 17, false, false);
            return true;
        }
        public bool WriteTipoAcabado2(int value, int rank, int line)
        {
            WriteColumnWithOutError(value.ToString(), rank, line, 18, false, false);
            return true;
        }
        public bool WriteTipoAcabado3(int value, int rank, int line)
        {
            WriteColumnWithOutError(value.ToString(), rank, line, 19, false, false);
            return true;
        }
    }

    /// <summary>
    /// List of finish-type rows from TIPOACABADO that also supplies catalog, file and key to each
    /// ModeloTipoAcabado it creates.
    /// </summary>
    public class TablaModelosTipoAcabado : List<ModeloTipoAcabado>
    {
        Appli _Appli;
        Catalog _Catalog;
        int _Rank;
        List<int> _Ranks;
        string _FicheroCatalogo;
        string _ClaveCatalogo;
        /// <summary>
        /// Cached line count of TIPOACABADO; -1 means it has not been fetched yet or must be
        /// fetched again.
        /// </summary>
        int _NModelosTiposAcabado;

        /// <summary>
        /// Without an Appli, NModelosTiposAcabado resolves to 0, so Carga adds nothing, and
        /// CurrentCatalog is null, so items created from this table receive a null catalog.
        /// </summary>
        public TablaModelosTipoAcabado()
        {
            _NModelosTiposAcabado = -1;
        }

        /// <summary>
        /// appli must be non-null: its Catalog is read here and becomes the catalog for every item
        /// built from this table.
        /// </summary>
        public TablaModelosTipoAcabado(Appli appli, string ficheroCatalogo, string claveCatalogo)
        {
            _NModelosTiposAcabado = -1;
            _Catalog = appli.Catalog;
            _Appli = appli;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;
        }

        public Appli CurrentAppli
        {
			get { return _Appli; }
        }

        public Catalog CurrentCatalog
        {
			get { return _Catalog; }
        }

        public int Rank
        {
			get { return _Rank; }
			set { _Rank = value; }
        }

        public string FicheroCatalogo
        {
			get { return _FicheroCatalogo; }
			set { _FicheroCatalogo = value; }
        }
      
        public string ClaveCatalogo
        {
			get { return _ClaveCatalogo; }
			set { _ClaveCatalogo = value; }
        }

        /// <summary>
        /// Reading true means the count will be fetched on next access. Setting true clears the
        /// cache to -1; setting false leaves it unchanged, so false never marks a count as valid.
        /// </summary>
        public bool Recarga
        {
            get { return _NModelosTiposAcabado < 0; }
            set { _NModelosTiposAcabado = value ? -1 : _NModelosTiposAcabado; }
        }

        /// <summary>
        /// Counts the lines of TIPOACABADO through the Appli's catalog on first access and caches
        /// the result. With no Appli the cached value is 0, and it stays 0 until Recarga is set to
        /// true.
        /// </summary>
        public int NModelosTiposAcabado
        {
            get
            {
                if (_NModelosTiposAcabado < 0)
                {
                    _NModelosTiposAcabado =
                        _Appli == null ? 0 :
                        _Appli.Catalog.TableGetLinesNb(TableId.TIPOACABADO, -1);
                }
                return _NModelosTiposAcabado;
            }
        }

        public void Carga(int rank, int nb)
        {
            if (rank < 0) nb = NModelosTiposAcabado;
            for (int i = 0; i < nb; i++)
            {
                // Each item is built with this table as parent so it shares the table's catalog,
                // file and key.
                ModeloTipoAcabado modTipoAcabado = new ModeloTipoAcabado(this);
                modTipoAcabado.Read(rank, i);
                modTipoAcabado.Rank = rank < 0 ? _Catalog.TableGetClusterRankFromLineRank(TableId.TIPOACABADO, i) : rank;
                Add(modTipoAcabado);
            }
        }

        /// <summary>
        /// Appends one item per table line and returns how many were read. The list is not cleared
        /// first, so a second call adds the same rows again unless Clear is called in between.
        /// </summary>
        public int Carga()
        {
            int nb = NModelosTiposAcabado;
            for (int line = 0; line < nb; line++)
            {
                ModeloTipoAcabado modTipoAcabado = new ModeloTipoAcabado(this);
                modTipoAcabado.Read(-1, line);
                // Storing the cluster rank for this line lets a later Write(-1, -1) on the item
                // fall back to the row it came from.
                modTipoAcabado.Rank = _Catalog.TableGetClusterRankFromLineRank(TableId.TIPOACABADO, line);
                Add(modTipoAcabado);
            }
            return nb;
        }

    }

    /// <summary>
    /// One TIPOACABADO row: column 0 model, 1 reference, 2 finish type, 3 selection, 4 linked flag,
    /// 5 count. Modelo is read but never written by this class.
    /// </summary>
    public class ModeloTipoAcabado : MobiScriptTableItem
    {
        TablaModelosTipoAcabado _Parent;
        string _Modelo;
        string _Referencia;
        int _TipoAcabado;
        int _Seleccion;
        bool _Enlazadas;
        int _Nb;

        public ModeloTipoAcabado(TablaModelosTipoAcabado parent) :
            base(TableId.TIPOACABADO, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo) {
            _Parent = parent;
        }

        /// <summary>
        /// Fills the row values from the arguments; parent supplies catalog, file and key to the
        /// base constructor.
        /// </summary>
        public ModeloTipoAcabado(string modelo, string referencia, int tipoAcabado,
                                 int seleccion, bool enlazadas, int Nb, TablaModelosTipoAcabado parent) :
            base(TableId.TIPOACABADO, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo) {
            _Modelo = modelo;
            _Referencia = referencia;
            _TipoAcabado = tipoAcabado;
            _Seleccion = seleccion ;
            _Enlazadas = enlazadas;
            _Nb = Nb; ;
        }

        public string Modelo
        {
			get { return _Modelo; }
			set { _Modelo = value; }
        }

        public string Referencia
        {
			get { return _Referencia; }
			set { _Referencia = value; }
        }

        public int TipoAcabado
        {
			get { return _TipoAcabado; }
			set { _TipoAcabado = value; }
        }

        public int Seleccion
        {
			get { return _Seleccion; }
			set { _Seleccion = value; }
        }

        public bool Enlazadas
        {
			get { return _Enlazadas; }
			set { _Enlazadas = value; }
        }

        public int Nb
        {
			get { return _Nb; }
			set { _Nb = value; }
        }

        /// <summary>
        /// Each *Set property stores the value and immediately writes that single column with rank
        /// and line -1. It calls the column writer directly, so Write's fallback to Rank and Line
        /// does not apply and -1, -1 reach the base writer as they are.
        /// </summary>
        public string ReferenciaSet
        {
			get { return _Referencia; }
			set { _Referencia = value; WriteReferencia(-1, -1); }
        }

        public int TipoAcabadoSet
        {
			get { return _TipoAcabado; }
			set { _TipoAcabado = value; WriteTipoAcabado(-1, -1); }
        }

		public int SeleccionSet
        {
			get { return _Seleccion; }
			set { _Seleccion = value; WriteSeleccion(-1, -1); }
        }

        public bool EnlazadasSet
        {
			get { return _Enlazadas; }
			set { _Enlazadas = value; WriteEnlazadas(-1, -1); }
        }

		public int NbSet
        {
			get { return _Nb; }
			set { _Nb = value; WriteNb(-1, -1); }
        }

        /// <summary>
        /// Uses the same defaults as ModeloAcabado.Read; every column is read at the same rank and
        /// line.
        /// </summary>
        public void Read(int rank = -1, int line = -2)
        {
            _Modelo = ReadModelo(rank, line);
            _Referencia = ReadReferencia(rank, line);
            _TipoAcabado = ReadTipoAcabado(rank, line);
            _Seleccion = ReadSeleccion(rank, line);
            _Enlazadas = ReadEnlazadas(rank, line);
            _Nb = ReadNb(rank, line);
        }

        public string ReadModelo(int rank, int line)
        {
            return ReadColumnString(rank, line, 0);
        }

        public string ReadReferencia(int rank, int line)
        {
            return ReadColumnString(rank, line, 1);
        }

        public int ReadTipoAcabado(int rank, int line)
        {
            return ReadColumnInt(rank, line, 2);
        }

        public int ReadSeleccion(int rank, int line)
        {
            return ReadColumnInt(rank, line, 3);
        }

        public bool ReadEnlazadas(int rank, int line)
        {
            return ReadColumnBool(rank, line, 4);
        }

        public int ReadNb(int rank, int line)
        {
            return ReadColumnInt(rank, line, 5);
        }




        /// <summary>
        /// Same locate-or-insert rule as ModeloAcabado.WriteByReferencia: a new line is inserted
        /// only when the found line is zero or less and its reference column differs from
        /// Referencia.
        /// </summary>
        public bool WriteByReferencia(int rank = -1, int line = -1)
        {
            int referenceLine = LineRank(Referencia, rank, line, true, false);
            if (referenceLine <= 0 &&
                ReadReferencia(referenceLine, line) != Referencia)
            {
                referenceLine = InsertLine(rank, line);
            }
            return Write(rank, referenceLine);
        }

        /// <summary>
        /// Writes columns 1 to 5 in order and stops at the first false. Both coordinates negative
        /// selects this item's Rank and Line, as in ModeloAcabado.Write.
        /// </summary>
        public bool Write(int rankN = -1, int lineN = -1)
        {

            int rank = rankN;
            int line = lineN;
            if (rank < 0 && line < 0)
            {
                rank = Rank;
                line = Line;
            }

            return 
                WriteReferencia(rank, line) &&
                WriteTipoAcabado(rank, line) &&
                WriteSeleccion(rank, line) &&
                WriteEnlazadas(rank, line) &&
                WriteNb(rank, line);
        }
        public bool WriteReferencia(int rank, int line)
        {
            return WriteReferencia(_Referencia, rank, line);
        }
        public bool WriteTipoAcabado(int rank, int line)
        {
            return WriteTipoAcabado(_TipoAcabado, rank, line);
        }
        public bool WriteSeleccion(int rank, int line)
        {
            return WriteSeleccion(_Seleccion, rank, line);
        }
        public bool WriteEnlazadas(int rank, int line)
        {
            return WriteEnlazadas(_Enlazadas, rank, line);
        }
        public bool WriteNb(int rank, int line)
        {
            return WriteNb(_Nb, rank, line);
        }


        public bool WriteReferencia(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 1, false, false);
        }

        public bool WriteTipoAcabado(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 2);
        }

        public bool WriteSeleccion(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 3);
        }

        /// <summary>
        /// The flag is turned into 1 or 0 before it reaches WriteColumnBool, unlike the other
        /// classes here, which pass the bool itself.
        /// </summary>
        public bool WriteEnlazadas(bool value, int rank, int line)
        {
            return WriteColumnBool(value ? 1 : 0, rank, line, 4);
        }

        public bool WriteNb(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 5);
        }
    }

    /// <summary>
    /// List of TUNOPRECIO price rows tied to a Bloque, which BloquePadre resolves on demand.
    /// </summary>
    public class TablaPrecios : List<PrecioTableItem>
    {
        Appli _Appli;
        Catalog _Catalog;
        int _Rank;
        string _FicheroCatalogo;
        string _ClaveCatalogo;
        Bloque _Parent;

        TablaBloques _TablaBloques;

        
        /// <summary>
        /// Leaves Appli and catalog null, so items created from a table built this way get a null
        /// catalog, and BloquePadre needs a block assigned through its setter first.
        /// </summary>
        public TablaPrecios()
        {
        }

        public TablaPrecios(Appli appli, string ficheroCatalogo, string claveCatalogo,
                            Bloque parent)
        {
            _Catalog = appli.Catalog;
            _Appli = appli;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;
            _Parent = parent;
        }

        public Appli CurrentAppli
        {
            get { return _Appli; }
        }

        public Catalog CurrentCatalog
        {
			get { return _Catalog; }
        }

		public int Rank
		{
			get { return _Rank; }
			set { _Rank = value; }
		}

        public string FicheroCatalogo
        {
			get { return _FicheroCatalogo; }
			set { _FicheroCatalogo = value; }
        }

        public string ClaveCatalogo
        {
			get { return _ClaveCatalogo; }
			set { _ClaveCatalogo = value; }
        }

        /// <summary>
        /// When no block was given, one is built from the first price row: its Referencia is looked
        /// up by name in TUNOPRECIO and the block is loaded from that line rank. The list must then
        /// hold at least one item, since First throws on an empty list.
        /// </summary>
        public Bloque BloquePadre
        {
            get
            {
                if (_Parent == null)
                {
                    if (_TablaBloques == null)
                    {
                        // A TablaBloques with a null parent is created only once and reused on
                        // later calls.
                        _TablaBloques = new TablaBloques(_Appli, _FicheroCatalogo, _ClaveCatalogo, null);
                    }
                    _Parent = new Bloque(_TablaBloques, _FicheroCatalogo, _ClaveCatalogo);
                    PrecioTableItem item = this.First();
                    int rank = _Catalog.TableGetLineRankFromName(TableId.TUNOPRECIO, -1, 0, item.Referencia, false);
                    _Parent.LoadFromArticleRank(rank);
                }
               else
                    if (_TablaBloques == null)
                    {
                        // With a block already set, the table of blocks is taken from that block's
                        // Parent.
                        _TablaBloques = _Parent.Parent;
                    }

                return _Parent;
            }
            set
            {
                // value must be non-null when no TablaBloques is known yet, because its Parent is
                // read next.
                _Parent = value;
                if (_TablaBloques == null)
                {
                    _TablaBloques = _Parent.Parent;
                }
            }
        }
    }

    /// <summary>
    /// One TUNOPRECIO row: reference in column 0, direction in column 1 and the price text in
    /// column 2, plus the whole line kept both as one string and as a list of strings.
    /// </summary>
    public class PrecioTableItem : MobiScriptTableItem
    {
        string _Referencia;
        string _Sentido;
        string _Precio;
		string _PreciosString;
        List<string> _Precios;
        TablaPrecios _Parent;

        public PrecioTableItem(TablaPrecios parent) :
            base(TableId.TUNOPRECIO, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
        }

        public PrecioTableItem(string referencia, string sentido, string precio, TablaPrecios parent) :
            base(TableId.TUNOPRECIO, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            _Referencia = referencia;
            _Precio = precio;
            _Sentido = sentido;
            // A null price becomes an empty string, so Precio is not null after this constructor
            // and PrecioDbl yields 0.
            if (_Precio == null)
                _Precio = "";
        }

        public string Referencia
        {
			get { return _Referencia; }
			set { _Referencia = value; }
        }
        public string Sentido
        {
			get { return _Sentido; }
			set { _Sentido = value; }
        }
        public string Precio
        {
			get { return _Precio; }
			set { _Precio = value; }
        }

        /// <summary>
        /// Parses the stored text with double.TryParse under the current culture; text that does
        /// not parse, including empty or null, yields 0. Example: "12.5" gives 12.5 where the
        /// decimal separator is a point, and "abc" gives 0.
        /// </summary>
        public double PrecioDbl
        {
			get { double valor; double.TryParse(_Precio, out valor); return valor; }
        }

        public string PreciosString
        {
			get { return _PreciosString; }
			set { _PreciosString = value; }
        }

        public List<string> Precios
        {
			get { return _Precios; }
			set { _Precios = value; }
        }

        public void ReadByName(string referencia)
        {
            int Rank = LineRank(referencia, -1, 0, true, false);
            Read(-1, Rank);
        }

        /// <summary>
        /// Reads the three columns, then the full line twice: once as a single string and once as a
        /// list.
        /// </summary>
        public void Read(int rank = -1, int line = -2, bool loadPrices = false)
        {
            _Referencia = ReadReferencia(rank, line);
            _Sentido = ReadSentido(rank, line);
            _Precio = ReadPrecio(rank, line);
			_PreciosString = ReadLineStr(rank, line);
			_Precios = ReadLine(rank, line);
        }

        public string ReadReferencia(int rank, int line)
        {
            return ReadColumnString(rank, line, 0);
        }

        public string ReadSentido(int rank, int line)
        {
            return ReadColumnString(rank, line, 1);
        }

        public string ReadPrecio(int rank, int line)
        {
            return ReadColumnString(rank, line, 2);
        }

        /// <summary>
        /// Unlike the other WriteByReferencia methods, this one has no default arguments and
        /// searches with the _Referencia field.
        /// </summary>
        public bool WriteByReferencia(int rank, int line)
        {
            int referenceLine = LineRank(_Referencia, rank, line, true, false);
            if (referenceLine <= 0 &&
                ReadReferencia(referenceLine, line) != Referencia)
            {
                referenceLine = InsertLine(rank, line);
            }
            return Write(rank, referenceLine);
        }
        /// <summary>
        /// Writes reference, direction and price in that order and stops at the first false. There
        /// is no fallback to Rank and Line here, so the caller's coordinates are used exactly as
        /// given.
        /// </summary>
        public bool Write(int rank, int line)
        {
            return WriteReferencia(rank, line) && WriteSentido(rank, line) && WritePrecio(rank, line);
        }
        public bool WriteReferencia(int rank, int line)
        {
            return WriteReferencia(_Referencia, rank, line);
        }
        public bool WriteSentido(int rank, int line)
        {
            return WriteSentido(_Sentido, rank, line);
        }
        public bool WritePrecio(int rank, int line)
        {
            return WritePrecio(_Precio, rank, line);
        }


        public bool WriteReferencia(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 0, false, false);
        }

        public bool WriteSentido(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 1, false, false);
        }

        public bool WritePrecio(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 2, false, false);
        }
    }

    /// <summary>
    /// Holds the catalog, catalog file and key that each Primitiva2D passes to its base
    /// constructor; the three values are set only by the constructor and are exposed read-only.
    /// </summary>
    public class TablaPrimitivas2D : List<Primitiva2D>
    {
        Catalog _Catalog;
        string _FicheroCatalogo;
        string _ClaveCatalogo;
        string _FicheroCatalogoBase;

        public TablaPrimitivas2D(Catalog catalog, string ficheroCatalogo, string claveCatalogo)
        {
            _Catalog = catalog;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;
        }

        public Catalog CurrentCatalog
        {
			get { return _Catalog; }
        }
        
        public string FicheroCatalogo
        {
			get { return _FicheroCatalogo; }
        }
        
        public string ClaveCatalogo
        {
			get { return _ClaveCatalogo; }
        }
    }

    /// <summary>
    /// TPRIMITIVA row held purely as values: the single constructor stores every field, and this
    /// class defines no read or write methods.
    /// </summary>
    public class Primitiva2D : MobiScriptTableItem
    {

        Entidad2D _EntidadPadre;
        TablaPrimitivas2D _Parent;
        string _Codigo;
        string _Entidad3D;
        string _TipoColor;
        string _Textura;
        int _Intensidad;
        int _Sin;
        int _Texturizado;
        string _Sentido;
        string _SentidoTransmitido;
        string _AbiertoCerrado;
        int _Detalle;
        int _No;
        string _TablaPuntosMedidas;

        /// <summary>
        /// parent must be non-null because its catalog, file and key feed the base constructor; the
        /// tablaMedidas argument is stored as TablaPuntosMedidas.
        /// </summary>
        public Primitiva2D(string codigo, string entidad3D, string tipoColor, string textura, int intensidad,
            int sin, int texturizado, string sentido, string sentidoTransmitido, string abiertoCerrado, int detalle, int no, 
            string tablaMedidas, TablaPrimitivas2D parent) :
            base(TableId.TPRIMITIVA, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Codigo = codigo;
            _Entidad3D = entidad3D;
            _TipoColor = tipoColor;
            _Textura = textura;
            _Intensidad = intensidad;
            _Sin = sin;
            _Texturizado = texturizado;
            _Sentido = sentido;
            _SentidoTransmitido = sentidoTransmitido;
            _AbiertoCerrado = abiertoCerrado;
            _Detalle = detalle;
            _No = no;
            _TablaPuntosMedidas = tablaMedidas;
            _Parent = parent;
        }

        public string Codigo
        {
			get { return _Codigo; }
			set { _Codigo = value; }
        }
        public string Entidad3D
        {
			get { return _Entidad3D; }
			set { _Entidad3D = value; }
        }
        public string TipoColor
        {
			get { return _TipoColor; }
			set { _TipoColor = value; }
        }
        public string Textura
        {
			get { return _Textura; }
			set { _Textura = value; }
        }
        public int Intensidad
        {
			get { return _Intensidad; }
			set { _Intensidad = value; }
        }
        public int Sin
        {
			get { return _Sin; }
			set { _Sin = value; }
        }
        public int Texturizado
        {
			get { return _Texturizado; }
			set { _Texturizado = value; }
        }
        public string Sentido
        {
			get { return _Sentido; }
			set { _Sentido = value; }
        }
        public string SentidoTransmitido
        {
			get { return _SentidoTransmitido; }
			set { _SentidoTransmitido = value; }
        }
        public string AbiertoCerrado
        {
			get { return _AbiertoCerrado; }
			set { _AbiertoCerrado = value; }
        }
        public int Detalle
        {
			get { return _Detalle; }
			set { _Detalle = value; }
        }
        public int No
        {
			get { return _No; }
			set { _No = value; }
        }
        public string TablaPuntosMedidas
        {
			get { return _TablaPuntosMedidas; }
			set { _TablaPuntosMedidas = value; }
        }
    };
}
