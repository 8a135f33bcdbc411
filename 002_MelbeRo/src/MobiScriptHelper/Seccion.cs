/*
 * Represents one row of the catalog's layers table as a section: code, reference and block count
 * in columns 0 to 2. It also owns a TablaBloques of its blocks, created in the constructor with
 * this section as owner. The Load methods locate a row by rank, name or code, read its three
 * columns, then load the blocks for that same rank. Blocks are skipped only when hidden sections
 * are excluded and the reference starts with "@". The Write methods locate or insert the row,
 * store the resulting rank in the parent TablaSecciones and on this item, then write the columns;
 * article totals and lists come from the blocks and are cached on first use.
 */
using KD.SDK;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace MelbeRo.MobiScriptHelper
{
    public class Seccion : MobiScriptTableItem
    {
        /// <summary>
        /// Owning section table; the Write methods overwrite its Rank with the row they locate or
        /// insert.
        /// </summary>
        private TablaSecciones _Parent;
        /// <summary>
        /// Created in both constructors, so it is null only if set to null through Bloques; the
        /// block helpers still check for null.
        /// </summary>
        private TablaBloques _Bloques;
        private string _Codigo;
        private string _Referencia;
        /// <summary>
        /// Block count as read from or written to column 2; it is not derived from the number of
        /// loaded blocks.
        /// </summary>
        private int _Nb;
        List<Articulo> _ListadoArticulos;

        public TablaBloques Bloques { get => _Bloques; set => _Bloques = value; }
        public string Referencia { get => _Referencia; set => _Referencia = value; }
        public string Codigo { get => _Codigo; set => _Codigo = value; }
        public int NBloques { get => _Nb; set => _Nb = value;}

        /// <summary>
        /// -1 marks the count as not yet computed. Once summed over the blocks it is kept, so
        /// blocks loaded or added later do not change NArticulos.
        /// </summary>
        int _NArticulos = -1;
        public int NArticulos {
            get {
                if (_NArticulos < 0) _NArticulos = Bloques.Sum(x=>x.NArticulos);
                return _NArticulos;
            }
        }

        /// <summary>
        /// Taken from the block table on first access and cached; later accesses return the cached
        /// list even after blocks change.
        /// </summary>
        public List<Articulo> ListadoArticulos { 
            get {
                if (_ListadoArticulos == null)
                    _ListadoArticulos = Bloques.ListadoArticulos;
                return _ListadoArticulos;
            }
        }

        /// <summary>
        /// Codigo, Referencia and NBloques stay null or zero until a Load or Read method fills them
        /// from the table.
        /// </summary>
        public Seccion(TablaSecciones parent) : base(CatalogEnum.TableId.table_layers, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            _Bloques = new TablaBloques(_Parent.CurrentAppli,_Parent.FicheroCatalogo,_Parent.ClaveCatalogo,this);
        }

        public Seccion(string codigo, string referencia, int nb,TablaSecciones parent) : 
            base(CatalogEnum.TableId.table_layers, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            _Codigo = codigo;
            _Referencia = referencia;
            _Nb = nb;
            _Bloques = new TablaBloques(_Parent.CurrentAppli, _Parent.FicheroCatalogo, _Parent.ClaveCatalogo, this);
        }

        public void LoadSeccionByRank(int rank, bool loadPrices = false, bool loadOcultos = true)
        {
            bool loadFlag = true;
            Read(-1, rank);
            if (!loadOcultos) loadFlag = !_Referencia.StartsWith("@") ;
            if (loadFlag)
            {
                _Bloques.LoadByRank(rank, loadPrices);
            }
        }

        /// <summary>
        /// Looks up the row by name. Rank is set and blocks are loaded only when the lookup returns
        /// a non-negative rank, with the same "@" rule as LoadSeccionByRank.
        /// </summary>
        public void LoadSeccionByName(string name, bool loadOcultos = true)
        {
            bool loadFlag = true;
            int rank = ReadLineRankByName(name,-1);
            Read(-1, rank);
            if (rank >= 0)
            {
                Rank = rank;
                if (!loadOcultos) loadFlag = !_Referencia.StartsWith("@");
                if (loadFlag)
                {
                    _Bloques.LoadByRank(rank);
                }
            }
        }

        /// <summary>
        /// Same steps as LoadSeccionByName, but the row is searched by code and Rank is not set.
        /// </summary>
        public void LoadSeccionByCode(string code, bool loadOcultos = true)
        {
            bool loadFlag = true;
            int rank = ReadLineRankByCode(code, -1);
            Read(-1, rank);
            if (rank >= 0)
            {                
                if (!loadOcultos) loadFlag = !_Referencia.StartsWith("@");
                if (loadFlag)
                {
                    _Bloques.LoadByRank(rank);
                }
            }
        }

        /// <summary>
        /// The defaults -1 and -2 are passed unchanged to the column readers; callers in this class
        /// pass -1 and a row rank.
        /// </summary>
        public void Read(int rank = -1, int line = -2)
        {
            _Codigo = ReadCodigo(rank, line);
            _Referencia = ReadReferencia(rank, line);
            _Nb = ReadNBloques(rank, line);
        }

        /// <summary>
        /// Column layout of the layers table: 0 code, 1 reference, 2 block count.
        /// </summary>
        public string ReadCodigo(int rank, int line) => ReadColumnString(rank, line, 0);
        public string ReadReferencia(int rank, int line) => ReadColumnString(rank, line, 1);
        public int ReadNBloques(int rank, int line) => ReadColumnInt(rank, line, 2);

        public bool WriteByReferenciaComp(int rank, int line,bool insert = false)
        {
            return WriteByReferencia(rank, line, insert);
        }
        
        /// <summary>
        /// Finds the row by reference; if the rank found is zero or less and the reference column of
        /// that row does not hold the reference, a new line is inserted and its rank shared with both the
        /// parent table and this item before all columns are written.
        /// </summary>
        public bool WriteByReferencia(int rank, int line,bool insert = false)
        {
            _Parent.Rank = LineRank(_Referencia, rank, line);
            if (_Parent.Rank <= 0 && ReadReferencia(_Parent.Rank, line) != _Referencia)
            {
                _Parent.Rank = InsertLine(rank, line);
                Rank = _Parent.Rank;
            }
            // Writes with the caller's rank and the found or inserted rank as the line; insert is
            // forwarded only to the code column.
            return Write(rank, _Parent.Rank, insert);
        }

        /// <summary>
        /// Same locate-or-insert rule as WriteByReferencia, but matched on column 0, and the found
        /// or inserted rank is used as the rank with the caller's line.
        /// </summary>
        public bool WriteByCodigo(int rank,int line)
        {
            _Parent.Rank = LineRank(_Codigo, rank, line, false);
            if (_Parent.Rank <= 0 && ReadColumnString(_Parent.Rank, line, 0) != _Codigo)
            {
                _Parent.Rank = InsertLine(rank, line);
                Rank = _Parent.Rank;
            }
            return Write(_Parent.Rank, line);
        }

        /// <summary>
        /// The &amp;&amp; chain stops at the first failed column, in the order code, reference,
        /// block count. A false result can leave earlier columns written and later ones untouched.
        /// </summary>
        public bool Write(int rank, int line,bool insert = false) => WriteCodigo(rank,line,insert) && 
                                                             WriteReferencia(rank,line) && 
                                                             WriteNBloques(rank, line) ;

        public bool WriteCodigo(int rank, int line, bool insert = false) => WriteCodigo(_Codigo, rank, line, insert);
        
        public bool WriteReferencia(int rank, int line) => WriteReferencia(_Referencia, rank, line);

        public bool WriteNBloques(int rank, int line) => WriteNBloques(_Nb, rank,line);

        public bool WriteCodigo(string value, int rank, int line, bool insert = false) => WriteColumn(value, rank, line, 0, insert, false);

        public bool WriteReferencia(string value, int rank, int line) => WriteColumn(value, rank, line, 1, false, false);

        public bool WriteNBloques(int value, int rank, int line) => WriteColumnInt(value, rank, line, 2);

        public void AddWriteBloqueVacio(string reference, int rank, int line)
        {
            AddWriteBloqueVacioReferencia("",rank,line);
        }

        /// <summary>
        /// Adds and writes a block with the given reference and fixed values: zero blocks, zero
        /// height, "-1" for tarifacion, and empty familia and descripcion.
        /// </summary>
        public void AddWriteBloqueVacioReferencia(string reference, int rank, int line)
        {
            AddWriteBloque(reference,0,0,"-1","","",rank,line);
        }

        /// <summary>
        /// Returns null when there is no block table; otherwise it returns whatever AddByCodigo
        /// returns, with the fixed argument "sobre".
        /// </summary>
        public Bloque AddWriteBloqueByCode(string codigo, string script, string reference, int nBlocks, int alturaInstal, string tarifacion, string familia, string descripcion, int rank, int line)
        {
            Bloque bloque = null;
            if (_Bloques != null)
            {
                bloque = _Bloques.AddByCodigo(codigo, script, reference, nBlocks, "sobre", alturaInstal, tarifacion, familia, descripcion, rank, line);
            }
            return bloque;
        }

        /// <summary>
        /// Adds to the block table, then writes whichever block is last in it at the given rank and
        /// line; without a block table nothing happens.
        /// </summary>
        public void AddWriteBloque(string reference, int nBlocks, int alturaInstal, string tarifacion, string familia, string descripcion, int rank, int line)
        {
            if (_Bloques != null)
            {
                _Bloques.Add(reference, nBlocks, alturaInstal,tarifacion, familia, descripcion);
                _Bloques.Last().Write(rank, line);
            }
        }

        /// <summary>
        /// Adds in memory only; nothing is written to the catalog.
        /// </summary>
        public void AddBloque(string reference, int nBlocks, int alturaInstal, string tarifacion, string familia, string descripcion)
        {
            if (_Bloques != null)
            {
                _Bloques.Add(reference, nBlocks, alturaInstal, tarifacion, familia, descripcion);
            }
        }

        public Bloque LastBloque()
        {
            if (_Bloques != null)
            {
                return _Bloques.Last();
            }
            return null;
        }

        /// <summary>
        /// Returns the first block, in table order, holding an article whose Referencia equals the
        /// argument exactly, or null when none does. The inner break ends the article scan and the
        /// check after it ends the block scan, so later blocks are not searched.
        /// </summary>
        public Bloque RecuperaBloquePorReferencia(string referencia)
        {
            Bloque bloque = null;
            foreach (Bloque blq in Bloques)
            {
                foreach (Articulo art in blq.Articulos)
                {
                    if (art.Referencia == referencia)
                    {
                        bloque = blq;
                        break;
                    }
                }
                if (bloque != null)
                {
                    break;
                }
            }
            return bloque;
        }
    }
}
