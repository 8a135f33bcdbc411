/*
 * Loads and saves rows of the FamiliasAcabados table and blocks of finish types, with each list
 * carrying the application, catalog, file and key that its items use to reach the catalog.
 * TablaFamiliaAcabados is a list of FamiliaAcabado rows read consecutively from a start position.
 * FamiliaAcabado maps one row, reading thirteen columns and writing a subset of them.
 * TablaFamiliaTiposAcabado reads FamiliaTipoAcabado blocks the same way and, after adding each
 * one, asks it to load its own finishes from a line computed from the block's position. Items take
 * their catalog settings from the list passed to their constructor, so a list built with the
 * parameterless constructor gives them no catalog.
 */
using KD.SDK;
using System;
using System.Collections.Generic;

namespace MelbeRo.MobiScriptHelper
{
    /// <summary>
    /// Catalog context shared by every FamiliaAcabado created from this list; the parameterless
    /// constructor leaves all of it null or zero.
    /// </summary>
    public class TablaFamiliaAcabados : List<FamiliaAcabado>
    {
        private Appli _Appli;
        private Catalog _Catalog;
        private int _Rank;
        private string _FicheroCatalogo;
        private string _ClaveCatalogo;

        public TablaFamiliaAcabados()
        {
        }

        /// <summary>
        /// appli must not be null; its Catalog is read once here and kept in _Catalog, which
        /// CurrentCatalog then returns.
        /// </summary>
        public TablaFamiliaAcabados(Appli appli, string ficheroCatalogo, string claveCatalogo)
        {
            this._Catalog = appli.Catalog;
            this._Appli = appli;
            this._FicheroCatalogo = ficheroCatalogo;
            this._ClaveCatalogo = claveCatalogo;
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
            get { return _FicheroCatalogo;}
            set { _FicheroCatalogo = value; }
        }

        public string ClaveCatalogo
        {
            get { return _ClaveCatalogo; }
            set { _ClaveCatalogo= value; }
        }

        /// <summary>
        /// Counts all lines of the eFamiliasAcabados table through the application's catalog, or
        /// returns 0 when no application was given.
        /// </summary>
        public int NFamiliasTiposAcabado 
        {
            get 
            {
                if (_Appli != null)
                {
                    return _Appli.Catalog.TableGetLinesNb((CatalogEnum.TableId)CatalogEnum.AutocabinetsTableIds.eFamiliasAcabados, -1);
                }
                return 0;
            }
        }


        /// <summary>
        /// Reads nBloques consecutive rows starting at line and appends each one; with nBloques 0
        /// or less nothing is read. A non-positive rank becomes -1 and a non-positive line becomes
        /// 0, so rank 0, line -2 and nBloques 3 read (-1, 0), (-1, 1) and (-1, 2). The list is not
        /// cleared first.
        /// </summary>
        public void CargaAcabados(int rank = -1, int line = -2, int nBloques = 0)
        {
            // Para cada bloque opciÃ³n posible
            for (int i = 0; i < nBloques; i++)
            {
                FamiliaAcabado o = new FamiliaAcabado(this);

                // Normalizing inside the loop changes the values only on the first pass.
                if (rank <= 0) rank = -1;

                if (line <= 0) line = 0;

                o.Read(rank, line + i);

                this.Add(o);
            }
        }

        /// <summary>
        /// Creates a row bound to this list's catalog settings without adding it to the list.
        /// </summary>
        public FamiliaAcabado NewFamiliaAcabado()
        {
            return new FamiliaAcabado(this);
        }

    }

    /// <summary>
    /// One FamiliasAcabados row: text in columns 0 to 5, prices in columns 12 and 13, Tarifacion in
    /// column 14, Hilo in column 19 and three finish-type values in columns 20 to 22.
    /// </summary>
    public class FamiliaAcabado : MobiScriptTableItem
    {
        private TablaFamiliaAcabados _Parent;
        private string _Familia;
        private string _Codigo;
        private string _Cod;
        private string _Referencia;
        private string _Colorido1;
        private string _Colorido2;
        private int _Tarifacion;

        private int _Precio;
        private int _PrecioArticulo;

        private int _Hilo;
        private int _TipoAcabado1;
        private int _TipoAcabado2;
        private int _TipoAcabado3;


        public string Familia
        {
            get { return _Familia; }
            set { _Familia = value; }
        }

        public string Codigo
        {
            get { return _Codigo; }
            set { _Codigo = value; }
        }

        public string Cod
        {
            get { return _Cod; }
            set { _Cod = value; }
        }

        public string Referencia
        {
            get { return _Referencia; }
            set { _Referencia = value; }
        }

        public string Colorido1
        {
            get { return _Colorido1; }
            set { _Colorido1 = value; }
        }

        public string Colorido2
        {
            get { return _Colorido2; }
            set { _Colorido2 = value; }
        }

        public int Tarifacion
        {
            get { return _Tarifacion; }
            set { _Tarifacion = value; }
        }

        public int Precio
        {
            get { return _Precio; }
            set { _Precio = value; }
        }

        public int PrecioArticulo
        {
            get { return _PrecioArticulo; }
            set { _PrecioArticulo = value; }
        }

        public int Hilo
        {
            get { return _Hilo; }
            set { _Hilo= value; }
        }

        public int TipoAcabado1
        {
            get { return _TipoAcabado1; }
            set { _TipoAcabado1 = value; }
        }

        public int TipoAcabado2
        {
            get { return _TipoAcabado2; }
            set { _TipoAcabado2 = value; }
        }

        public int TipoAcabado3
        {
            get { return _TipoAcabado3; }
            set { _TipoAcabado3 = value; }
        }


        /// <summary>
        /// -1 marks Tarifacion and the three finish types as unset; Write skips a finish type that
        /// is still negative but writes Tarifacion whatever its value.
        /// </summary>
        public FamiliaAcabado(TablaFamiliaAcabados parent) : base(CatalogEnum.TableId.FamiliasAcabados, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Tarifacion = -1;
            _TipoAcabado1 = -1;
            _TipoAcabado2 = -1;
            _TipoAcabado3 = -1;
            _Parent= parent;
        }

        public FamiliaAcabado(string familia, string referencia, string num, string seleccion, string enlazadas, string codAcabadoAddRef, int nb, TablaFamiliaAcabados parent): base(CatalogEnum.TableId.FamiliasAcabados, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Tarifacion = -1;
            _TipoAcabado1 = -1;
            _TipoAcabado2 = -1;
            _TipoAcabado3 = -1;
            _Parent= parent;
        }

        /// <summary>
        /// Reads every mapped column, including Familia, Cod, Hilo and Precio, which Write does not
        /// write back.
        /// </summary>
        public void Read(int rank = -1, int line = -2)
        {
            _Familia = this.ReadFamilia(rank, line);
            _Codigo = this.ReadCodigo(rank, line);
            _Cod = this.ReadCod(rank, line);
            _Referencia = this.ReadReferencia(rank, line);
            _Colorido1 = this.ReadColorido1(rank, line);
            _Colorido2 = this.ReadColorido2(rank, line);
            _Tarifacion = this.ReadTarifacion(rank, line);
            _Hilo = this.ReadHilo(rank, line);
            _Precio = this.ReadPrecio(rank, line);
            _PrecioArticulo = this.ReadPrecioArticulo(rank, line);
            _TipoAcabado1 = this.ReadTipoAcabado1(rank, line);
            _TipoAcabado2 = this.ReadTipoAcabado2(rank, line);
            _TipoAcabado3 = this.ReadTipoAcabado3(rank, line);
        }

        public string ReadFamilia(int rank, int line)
        {
            return ReadColumnString(rank, line, 0);
        }

        public string ReadCod(int rank, int line)
        {
            return ReadColumnString(rank, line, 1);
        }

        public string ReadCodigo(int rank, int line)
        {
            return ReadColumnString(rank, line, 2);
        }

        public string ReadReferencia(int rank, int line)
        {
            return ReadColumnString(rank, line, 3);
        }

        public string ReadColorido1(int rank, int line)
        {
            return ReadColumnString(rank, line, 4);
        }

        public string ReadColorido2(int rank, int line)
        {
           return ReadColumnString(rank, line, 5);
        }

        public int ReadTarifacion(int rank, int line)
        {
            return ReadColumnInt(rank, line, 14);
        }

        public int ReadPrecioArticulo(int rank, int line)
        {
            return ReadColumnInt(rank, line, 12);
        }

        public int ReadPrecio(int rank, int line)
        {
            return ReadColumnInt(rank, line, 13);
        }

        public int ReadHilo(int rank, int line)
        {
            return ReadColumnInt(rank, line, 19);
        }

        public int ReadTipoAcabado1(int rank, int line)
        {
            return ReadColumnInt(rank, line, 20);
        }

        public int ReadTipoAcabado2(int rank, int line)
        {
            return ReadColumnInt(rank, line, 21);
        }


        public int ReadTipoAcabado3(int rank, int line)
        {
            return ReadColumnInt(rank, line, 22);
        }

        /// <summary>
        /// Same search-or-insert as Familia.WriteByReferencia: a line is inserted only when
        /// LineRank returns 0 or less and the reference read there differs, and the resulting value
        /// is passed to Write as the line.
        /// </summary>
        public bool WriteByReferencia(int rank, int line)
        {
            int theFamiliasRank = LineRank(this.Referencia, rank, line);
            if (theFamiliasRank <= 0 && ReadReferencia(theFamiliasRank, line) != this.Referencia)
            {
                theFamiliasRank = InsertLine(rank, line);
            }

            return this.Write(rank, theFamiliasRank); ;
        }

        /// <summary>
        /// Stores the search result on the parent list's Rank. On insertion the inserted value
        /// replaces line, so Write goes to the new line with the caller's rank; otherwise the
        /// caller's rank and line are used unchanged.
        /// </summary>
        public bool WriteByCodigo(int rank, int line)
        {
            _Parent.Rank = LineRank(this.Codigo, rank, line, false);
            if (_Parent.Rank <= 0 && ReadColumnString(_Parent.Rank, line, 0) != this.Codigo)
            {
                _Parent.Rank = InsertLine(rank, line);
                line = _Parent.Rank;
            }
            return Write(rank, line);
        }


        /// <summary>
        /// Returns true only if the five core columns and every finish type with a value of 0 or
        /// more were written; the result of the Colorido2 write does not count.
        /// </summary>
        public bool Write(int rank, int line)
        {
            bool retorno = false;

            //Escribimos primero este campo vacio por si hay fallo, quede vacio y se recargue toda la tabla no el rank anterior en blanco
            WriteColorido2(rank, line);
           
            // Short-circuits: a failure stops the remaining core columns from being written.
            retorno = WriteCodigo(rank, line) &&
                WriteReferencia(rank, line) &&
                WriteColorido1(rank, line) &&
                WriteTarifacion(rank, line) &&
                WritePrecioArticulo(rank, line);

            //Tiene un valor 
            if (_TipoAcabado1 >= 0)
            {
                // The finish type is written even when an earlier write failed, but its result is
                // folded in only while retorno is still true, so a false value stays false. For
                // example, a failed Referencia write with TipoAcabado1 = 4 still writes 4 and
                // returns false.
                bool resultWriteTipoAcabado1 = WriteTipoAcabado1(rank, line);

                if (retorno)
                {
                    retorno &= resultWriteTipoAcabado1;
                }
            }

            //Tiene un valor 
            if (_TipoAcabado2 >= 0)
            {
                bool resultWriteTipoAcabado2 = WriteTipoAcabado2(rank, line);

                if (retorno)
                {
                    retorno &= resultWriteTipoAcabado2;
                }
            }

            //Tiene un valor 
            if (_TipoAcabado3 >= 0)
            {
                bool resultWriteTipoAcabado3 = WriteTipoAcabado3(rank, line);

                if (retorno)
                {
                    retorno &= resultWriteTipoAcabado3;
                }
            }


            return retorno;
        }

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
            return WriteColorido1(_Colorido1, rank, line);
        }

        public bool WriteColorido2(int rank, int line)
        {
            return WriteColorido2(_Colorido2, rank, line);
        }


        /// <summary>
        /// When codeTextura finds a row in the Textures table, Colorido1 is replaced by that row's
        /// rank as text and column 4 is written; a texture at rank 57 stores "57". With an empty or
        /// null code, or a negative lookup result, the current Colorido1 is written unchanged.
        /// </summary>
        public bool WriteColorido1ByCodeTextura(int rank, int line, string codeTextura = "")
        {
            //agregado desde offline para escribir el Rank de la tabla de texturas pasando directamente el codigo de textura    
            if (!String.IsNullOrEmpty(codeTextura))
            {
                int textureRank = this.CurrentCatalog.TableGetLineRankFromCode(CatalogEnum.TableId.Textures, -1, 0, codeTextura);
                if (textureRank >= 0)
                {
                    this._Colorido1 = textureRank.ToString();
                }
            }

            return WriteColorido1(rank, line);
        }

        /// <summary>
        /// Same lookup as WriteColorido1ByCodeTextura, applied to Colorido2 and written through the
        /// column-5 writer that Write also calls first.
        /// </summary>
        public bool WriteColorido2ByCodeTextura(int rank, int line, string codeTextura = "")
        {
            //agregado desde offline para escribir el Rank de la tabla de texturas pasando directamente el codigo de textura    
            if (!String.IsNullOrEmpty(codeTextura))
            {
                int textureRank = this.CurrentCatalog.TableGetLineRankFromCode(CatalogEnum.TableId.Textures, -1, 0, codeTextura);
                if (textureRank >= 0)
                {
                    this._Colorido2 = textureRank.ToString();
                }
            }

            return WriteColorido2(rank, line);
        }



        public bool WriteTarifacion(int rank, int line)
        {
            return WriteTarifacion(_Tarifacion, rank, line);
        }

        public bool WritePrecioArticulo(int rank, int line)
        {
            return WritePrecioArticulo(_PrecioArticulo, rank, line);
        }

        public bool WriteHilo(int rank, int line)
        {
            return WriteHilo(_Hilo, rank, line);
        }

        public bool WriteTipoAcabado1(int rank, int line)
        {
            return WriteTipoAcabado1(TipoAcabado1, rank, line);
        }

        public bool WriteTipoAcabado2(int rank, int line)
        {
            return WriteTipoAcabado2(TipoAcabado2, rank, line);
        }

        public bool WriteTipoAcabado3(int rank, int line)
        {
            return WriteTipoAcabado3(TipoAcabado3, rank, line);
        }

        public bool WriteCodigo(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 2, false, false);
        }

        public bool WriteReferencia(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 3, false, false);
        }

        public bool WriteColorido1(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 4, false, false);
        }

        /// <summary>
        /// Calls the base WriteColumnWithOutError instead of the WriteColumn method of this class,
        /// so this write does not set Line itself.
        /// </summary>
        public bool WriteColorido2(string value, int rank, int line)
        {
            return WriteColumnWithOutError(value, rank, line, 5, false, false);
        }

        public bool WriteTarifacion(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 14);
        }

        public bool WritePrecioArticulo(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 12);
        }

        public bool WriteHilo(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 19);
        }

        public bool WriteTipoAcabado1(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 20);
        }

        public bool WriteTipoAcabado2(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 21);
        }

        public bool WriteTipoAcabado3(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 22);
        }

        /// <summary>
        /// Records the target line in Line before delegating to the base writer.
        /// </summary>
        public bool WriteColumn(string value, int rank, int line, int column, bool insert = false, bool esLlamada3d = false)
        {
            this.Line = line;
            return base.WriteColumn(value, rank, line, column, insert, esLlamada3d);
        }

        public bool WriteColumnInt(int value, int rank, int line, int column)
        {
            this.Line = line;
            return base.WriteColumnInt(value, rank, line, column);
        }

    }

    /// <summary>
    /// Holds finish-type blocks with the same kind of catalog context as TablaFamiliaAcabados;
    /// blocks created from it use its catalog settings.
    /// </summary>
    public class TablaFamiliaTiposAcabado : List<FamiliaTipoAcabado>
    {
        private Appli _Appli;
        private Catalog _Catalog;
        private int _Rank;
        private string _FicheroCatalogo;
        private string _ClaveCatalogo;

        public TablaFamiliaTiposAcabado()
        {
        }

        public TablaFamiliaTiposAcabado(Appli appli, string ficheroCatalogo, string claveCatalogo)
        {
            this._Catalog = appli.Catalog;
            this._Appli = appli;
            this._FicheroCatalogo = ficheroCatalogo;
            this._ClaveCatalogo = claveCatalogo;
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
        /// Counts all lines of the eRelBloqueAcabado table, or returns 0 when no application was
        /// given; the two-argument loader uses this count as the number of blocks.
        /// </summary>
        public int NFamiliasTiposAcabado
        {
            get
            {
                if (_Appli != null)
                {
                    return _Appli.Catalog.TableGetLinesNb((CatalogEnum.TableId)CatalogEnum.AutocabinetsTableIds.eRelBloqueAcabado, -1);
                }
                return 0;
            }
        }


        /// <summary>
        /// Carga todos los tipos de acabado de la tabla desde esa posición.
        /// </summary>
        public void CargaTiposAcabados(int rank = -1, int line = -2)
        {
            // Passes the table's whole line count as the number of blocks, starting from the
            // normalized line.
            CargaTiposAcabados(rank, line, NFamiliasTiposAcabado);
        }

        /// <summary>
        /// With nBloques 0 or less nothing is read and the list is unchanged; otherwise rank and
        /// line are normalized as in TablaFamiliaAcabados.CargaAcabados, and blocks are appended
        /// without clearing the list.
        /// </summary>
        public void CargaTiposAcabados(int rank = -1, int line = -2, int nBloques = 0)
        {
            // Para cada bloque posible
            for (int i = 0; i < nBloques; i++)
            {
                FamiliaTipoAcabado o = new FamiliaTipoAcabado(this);

                if (rank <= 0) rank = -1;

                if (line <= 0) line = 0;

                o.Read(rank, line + i);

                // Anadir bloque a la lista 
                this.Add(o);

                // The finish rows are the cluster of FamiliasAcabados at the block's own line,
                // counted from the first line of the rank's cluster when the rank is positive.
                int rankFamiliaAcabados = 0;
                if (rank > 0)
                {
                    rankFamiliaAcabados = this.CurrentCatalog.TableGetFirstLineRankFromClusterRank(CatalogEnum.TableId.FAMILIA_TIPO_ACABADO, rank) + line + i;
                }
                else
                {
                    rankFamiliaAcabados = line + i;
                }

                o.CargaAcabados(rankFamiliaAcabados, 0, o.Nb);
            }
        }

    }
}
