/*
 * Maps one row of the Familias catalog table onto typed fields: column 0 holds the code, column 1
 * the reference, and columns 2 through 9 the integer model settings and the block count. Read
 * fills every field from a row given by rank and line, and Write pushes them back column by column
 * through the base table item. The WriteBy variants first locate the row by reference or code and
 * insert a line when no match is found. Each Familia also owns a TablaFamiliaTiposAcabado built
 * from its parent table's application, file and key, which the CargaTiposAcabados overloads fill
 * with one block object per unit of Nb. WriteByCodigo stores the located rank on the parent table,
 * so the parent's Rank changes as a side effect.
 */
using KD.SDK;

namespace MelbeRo.MobiScriptHelper
{
    public class Familia : MobiScriptTableItem
    {
        /// <summary>
        /// Supplies the application, catalog, file and key for the finish-type list, and receives
        /// the located rank in WriteByCodigo.
        /// </summary>
        private TablaFamilias _Parent;
        private string _Codigo;
        private string _Referencia;
        private int _FrenteDeModelo;
        private int _CarcasaDeModelo;
        private int _TiradorDeModelo;
        private int _CajonDeModelo;
        private int _Lado;
        private int _TipoDeVidrio;
        private int _PrecioPorModelo;
        /// <summary>
        /// Number of blocks on this row (column 9); it sets how many finish-type blocks the
        /// parameterless CargaTiposAcabados reads.
        /// </summary>
        private int _Nb;

        /// <summary>
        /// Created in every constructor and appended to by the load methods; nothing here clears
        /// it, so loading twice adds the blocks twice.
        /// </summary>
        private TablaFamiliaTiposAcabado _TiposAcabado;


        public string Codigo 
        {
            get { return _Codigo; }
            set { _Codigo = value; }
        }

        public string Referencia 
        {
            get { return _Referencia; }
            set { _Referencia = value; }
        }

        public int FrenteDeModelo
        {
            get { return _FrenteDeModelo; }
            set { _FrenteDeModelo= value; }
        }

        public int CarcasaDeModelo
        {
            get { return _CarcasaDeModelo; }
            set { _CarcasaDeModelo= value; }
        }

        public int TiradorDeModelo
        {
            get { return _TiradorDeModelo; }
            set { _TiradorDeModelo= value; }
        }

        public int CajonDeModelo
        {
            get { return _CajonDeModelo; }
            set { _CajonDeModelo= value; }
        }

        public int Lado
        {
            get { return _Lado; }
            set { _Lado= value; }
        }

        public int TipoDeVidrio
        {
            get { return _TipoDeVidrio; }
            set { _TipoDeVidrio= value; }
        }

        public int PrecioPorModelo
        {
            get { return _PrecioPorModelo; }
            set { _PrecioPorModelo= value; }
        }

        public int Nb
        {
            get { return _Nb; }
            set { _Nb = value; }
        }

        public TablaFamiliaTiposAcabado TiposAcabado
        {
            get { return _TiposAcabado;}
            set { _TiposAcabado = value; }
        }


        /// <summary>
        /// parent is dereferenced in the base initializer, so it must not be null. All fields stay
        /// at their defaults and no finish types are loaded; call Read or one of the load methods
        /// afterward.
        /// </summary>
        public Familia(TablaFamilias parent) : base(CatalogEnum.TableId.Familias, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent= parent;

            _TiposAcabado = new TablaFamiliaTiposAcabado(parent.CurrentAppli, parent.FicheroCatalogo, parent.ClaveCatalogo);
        }

        /// <summary>
        /// Sets code, reference and block count, zeroes every model setting, and, like the previous
        /// constructor, does not load finish types.
        /// </summary>
        public Familia(string codigo, string referencia, int nb, TablaFamilias parent): base(CatalogEnum.TableId.Familias, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;

            _Codigo = codigo;
            _Referencia = referencia;
            _FrenteDeModelo = 0;
            _CarcasaDeModelo = 0;
            _TiradorDeModelo = 0;
            _CajonDeModelo = 0;
            _Lado = 0;
            _TipoDeVidrio = 0;
            _PrecioPorModelo = 0;
            _Nb = nb;

            _TiposAcabado = new TablaFamiliaTiposAcabado(parent.CurrentAppli, parent.FicheroCatalogo, parent.ClaveCatalogo);
        }

        /// <summary>
        /// Only this constructor loads finish types on creation, reading Nb blocks at whatever Rank
        /// the base item holds at that moment.
        /// </summary>
        public Familia(string codigo, string referencia, int frenteModelo, int carcasaModelo, int tiradorModelo, int cajonModelo, int lado, int tipoVidrio, int precioPorModelo, int nb, TablaFamilias parent) : base(CatalogEnum.TableId.Familias, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;

            _Codigo= codigo;
            _Referencia= referencia;
            _FrenteDeModelo= frenteModelo;
            _CarcasaDeModelo= carcasaModelo;
            _TiradorDeModelo= tiradorModelo;
            _CajonDeModelo= cajonModelo;
            _Lado= lado;
            _TipoDeVidrio= tipoVidrio;
            _PrecioPorModelo= precioPorModelo;
            _Nb= nb;

            _TiposAcabado = new TablaFamiliaTiposAcabado(parent.CurrentAppli, parent.FicheroCatalogo, parent.ClaveCatalogo);

            CargaTiposAcabados();
        }


        /// <summary>
        /// Reads Nb blocks at the current Rank, with block i taken from line i, and appends each
        /// one; unlike the three-argument overload it does not load each block's finishes. A call
        /// with no arguments binds here rather than to the overload whose parameters are all
        /// optional.
        /// </summary>
        public void CargaTiposAcabados()
        {
            // obtener rank actual
            int theRank = this.Rank;

            // Para cada bloque opciÃ³n posible
            for (int i = 0; i < this.Nb; i++)
            {
                FamiliaTipoAcabado o = new FamiliaTipoAcabado(this._TiposAcabado);
                o.Read(theRank, i);
                
                this._TiposAcabado.Add(o);
            }
        }

        public void CargaTiposAcabados(int rank = -1, int line = -2, int nb = 0)
        {
            // A block count of zero falls back to this item's own Rank and Nb through the
            // parameterless overload, so a row whose Nb is zero reads nothing.
            if (nb == 0)
            {
                this.CargaTiposAcabados();
                return;
            }

            // Non-positive ranks become -1 and non-positive lines become 0; for example, rank 0
            // and line -2 read blocks at (-1, 0), (-1, 1) and so on.
            if (rank <= 0) rank = -1;

            if (line <= 0) line = 0;

            // Recreated from the parent table's settings if it was set to null through the
            // TiposAcabado setter.
            if(this._TiposAcabado == null)
            {
                _TiposAcabado = new TablaFamiliaTiposAcabado(_Parent.CurrentAppli, _Parent.FicheroCatalogo, _Parent.ClaveCatalogo);
            }

            // Para cada bloque de Nb 
            for (int i = 0; i < nb; i++)
            {
                if (_TiposAcabado == null)
                {
                    _TiposAcabado = new TablaFamiliaTiposAcabado(_Parent.CurrentAppli, _Parent.FicheroCatalogo, _Parent.ClaveCatalogo);
                }

                FamiliaTipoAcabado o = new FamiliaTipoAcabado(this._TiposAcabado);
                o.Read(rank, line + i);
                // Each block loads its own finishes: the cluster at the block's line of the table.
                o.CargaAcabados((rank < 0 ? 0 : CurrentCatalog.TableGetFirstLineRankFromClusterRank(o.IdTabla, rank)) + line + i, 0, o.Nb);

                // Anadir opcion a la lista
                _TiposAcabado.Add(o);
            }
        }

        public bool CargaFamilias()
        {
            return true;
        }

        /// <summary>
        /// Returns true when the code was found, meaning Rank is 0 or more. The finish types are
        /// loaded either way; a missing code leaves Rank negative, and the loader turns that into
        /// -1.
        /// </summary>
        public bool CargaFamiliaByCode(string code)
        {
            ReadByCode(code);

            CargaTiposAcabados(this.Rank, 0, this.Nb);
           
            return (this.Rank >= 0) ? true : false;
        }

        /// <summary>
        /// Looks up the row whose code matches, reads all columns from it, then sets Rank from
        /// LineRank on the reference just read; when the lookup returns a negative value, Rank
        /// takes that value instead. Read runs before the check, so the fields are read even for a
        /// missing code.
        /// </summary>
        public void ReadByCode(string code)
        {
            int frank = CurrentCatalog.TableGetLineRankFromCode(CatalogEnum.TableId.Familias, -1, 0, code);
            Read(-1, frank);
            if (frank >= 0)
            {
                Rank = LineRank(_Referencia, -1, frank);
            }
            else
            {
                Rank = frank;
            }
        }

        /// <summary>
        /// The defaults, rank -1 and line -2, are passed unchanged to each column read.
        /// </summary>
        public void Read(int rank = -1, int line = -2)
        {
            _Codigo = this.ReadCodigo(rank, line);
            _Referencia = this.ReadReferencia(rank, line);
            _FrenteDeModelo = this.ReadFrenteDeModelo(rank, line);
            _CarcasaDeModelo = this.ReadCarcasaDeModelo(rank, line);
            _TiradorDeModelo = this.ReadTiradorDeModelo(rank, line);
            _CajonDeModelo = this.ReadCajonDeModelo(rank, line);
            _Lado = this.ReadLado(rank, line);
            _TipoDeVidrio = this.ReadTipoDeVidrio(rank, line);
            _PrecioPorModelo = this.ReadPrecioPorModelo(rank, line);
            _Nb = this.ReadNBloques(rank, line);
        }

        public string ReadCodigo(int rank, int line)
        {
            return ReadColumnString(rank, line, 0);
        }

        public string ReadReferencia(int rank, int line)
        {
            return ReadColumnString(rank, line, 1);
        }

        public int ReadFrenteDeModelo(int rank, int line)
        {
            return ReadColumnInt(rank, line, 2);
        }

        public int ReadCarcasaDeModelo(int rank, int line)
        {
            return ReadColumnInt(rank, line, 3);
        }

        public int ReadTiradorDeModelo(int rank, int line)
        {
            return ReadColumnInt(rank, line, 4);
        }

        public int ReadCajonDeModelo(int rank, int line)
        {
            return ReadColumnInt(rank, line, 5);
        }

        public int ReadLado(int rank, int line)
        {
            return ReadColumnInt(rank, line, 6);
        }

        public int ReadTipoDeVidrio(int rank, int line)
        {
            return ReadColumnInt(rank, line, 7);
        }

        public int ReadPrecioPorModelo(int rank, int line)
        {
            return ReadColumnInt(rank, line, 8);
        }

        public int ReadNBloques(int rank, int line)
        {
            return ReadColumnInt(rank, line, 9);
        }

        /// <summary>
        /// LineRank searches by reference. A new line is inserted only when the result is 0 or less
        /// and the reference read back at that position differs from this one. The located or
        /// inserted value is then passed to Write as the line, together with the caller's rank.
        /// </summary>
        public bool WriteByReferencia(int rank, int line)
        {
            int theFamiliasRank = LineRank(this.Referencia, rank, line);
            if (theFamiliasRank <= 0 && ReadReferencia(theFamiliasRank, line) !=this.Referencia)
            {
                theFamiliasRank = InsertLine(rank, line);
            }

            return this.Write(rank, theFamiliasRank); ;
        }

        /// <summary>
        /// Stores the LineRank result on the parent table's Rank. When a line has to be inserted,
        /// both the parent's Rank and this item's Rank take the new value, and Write uses the
        /// caller's rank and line; otherwise Write uses the found rank with the caller's line.
        /// </summary>
        public bool WriteByCodigo(int rank, int line)
        {
            bool bInsert = false;

            _Parent.Rank = LineRank(this.Codigo, rank, line, false);
            if (_Parent.Rank <= 0 && ReadColumnString(_Parent.Rank, line, 0) != this.Codigo)
            {
                _Parent.Rank = InsertLine(rank, line);
                this.Rank = this._Parent.Rank;

                bInsert = true;
            }
            
            if (bInsert)
            {
                return this.Write(rank, line);
            }
            else
            {
                return this.Write(_Parent.Rank, line);
            }
        }


        /// <summary>
        /// The writes short-circuit, so the first failing column stops the rest and the later
        /// columns keep their old values; Line is set to line even on failure.
        /// </summary>
        public bool Write(int rank, int line)
        {
            bool retorno = WriteCodigo(_Codigo, rank, line) &&
                WriteReferencia(_Referencia, rank, line) &&
                WriteFrenteDeModelo(_FrenteDeModelo, rank, line) &&
                WriteCarcasaDeModelo(_CarcasaDeModelo, rank, line) &&
                WriteTiradorDeModelo(_TiradorDeModelo, rank, line) &&
                WriteCajonDeModelo(_CajonDeModelo, rank, line) &&
                WriteLado(_Lado, rank, line) &&
                WriteTipoDeVidrio(_TipoDeVidrio, rank, line) &&
                WritePrecioPorModelo(_PrecioPorModelo, rank, line) &&
                WriteNBloques(_Nb, rank, line);
            this.Line = line;
            return retorno;
        }

        /// <summary>
        /// The two-argument writers write the current field value; the three-argument ones below
        /// take an explicit value and fix the column.
        /// </summary>
        public bool WriteCodigo(int rank, int line)
        {
            return WriteCodigo(_Codigo, rank, line);
        }

        public bool WriteReferencia(int rank, int line)
        {
            return WriteReferencia(_Referencia, rank, line);
        }

        public bool WriteFrenteDeModelo(int rank, int line)
        {
            return WriteFrenteDeModelo(_FrenteDeModelo, rank, line);
        }

        public bool WriteCarcasaDeModelo(int rank, int line)
        {
            return WriteCarcasaDeModelo(_CarcasaDeModelo, rank, line);
        }

        public bool WriteTiradorDeModelo(int rank, int line)
        {
            return WriteTiradorDeModelo(_TiradorDeModelo, rank, line);
        }

        public bool WriteCajonDeModelo(int rank, int line)
        {
            return WriteCajonDeModelo(_CajonDeModelo, rank, line);
        }

        public bool WriteLado(int rank, int line)
        {
            return WriteLado(_Lado, rank, line);
        }

        public bool WriteTipoDeVidrio(int rank, int line)
        {
            return WriteTipoDeVidrio(_TipoDeVidrio, rank, line);
        }

        public bool WritePrecioPorModelo(int rank, int line)
        {
            return WritePrecioPorModelo(_PrecioPorModelo, rank, line);
        }

        public bool WriteNBloques(int rank, int line)
        {
            return WriteNBloques(_Nb, rank, line);
        }

        public bool WriteCodigo(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 0, false, false);
        }

        public bool WriteReferencia(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 1, false, false);
        }

        public bool WriteFrenteDeModelo(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 2);
        }

        public bool WriteCarcasaDeModelo(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 3);
        }

        public bool WriteTiradorDeModelo(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 4);
        }

        public bool WriteCajonDeModelo(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 5);
        }

        public bool WriteLado(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 6);
        }

        public bool WriteTipoDeVidrio(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 7);
        }

        public bool WritePrecioPorModelo(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 8);
        }

        public bool WriteNBloques(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 9);
        }

        /// <summary>
        /// Records the target line in Line before delegating to the base writer; every string
        /// column writer in this class goes through here.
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

        /// <summary>
        /// Both coordinates default to -1; the result of DeleteLine is returned as is.
        /// </summary>
        public int Delete(int rank= -1, int line=-1)
        {
            return this.DeleteLine(rank, line);
        }
    }

}
