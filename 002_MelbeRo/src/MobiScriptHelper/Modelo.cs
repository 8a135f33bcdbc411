/*
 * Represents one row of the MODELO catalog table, with columns 0 to 6 held as fields. It also
 * holds the 2D entities read from the PERFIL rank whose name equals the model's reference. Reading
 * fills the fields and then loads those entities, so the reference must be known before
 * CargaEntidades runs. Writes go column by column through the base WriteColumn, either at a given
 * position or at the position found by looking up the reference or code. A model's finishes are
 * not stored here but filtered by code from the parent TablaModelos.
 */
using KD.SDK;
using static KD.SDK.CatalogEnum;
using System.Collections.Generic;

namespace MelbeRo.MobiScriptHelper
{
    public class Modelo : MobiScriptTableItem
    {
        /// <summary>
        /// Parent table: it supplies catalog settings and the finish list used by AcabadosModelo,
        /// and its Rank is overwritten by WriteByCodigo.
        /// </summary>
        private TablaModelos _Parent;

        private string _Codigo;
        private int _Grupo;
        private string _Referencia;
        private string _Script;
        private string _Descripcion;
        private int _Nb;
        private string _UseModelPrices;

        private TablaEntidades2D _Entidades2D;

        #region Propiedades

        /// <summary>
        /// Returns an empty list when the code is not found in this table. Otherwise it filters the
        /// parent's finishes by ModeloCodigo, so it is also empty until the parent's
        /// ModelosAcabados has been loaded.
        /// </summary>
        public List<ModeloAcabado> AcabadosModelo
        {
            get
            {
                if(CurrentCatalog.TableGetLineRankFromCode(IdTabla, 0, -1, _Codigo, false) >= 0)
                    return _Parent.AcabadosModelo(_Codigo);
                else
                    return new List<ModeloAcabado>();
            }
        }

        public string Codigo { get => _Codigo; set => _Codigo = value; }
        public int Grupo { get => _Grupo; set => _Grupo = value; }
        public string Referencia { get => _Referencia; set => _Referencia = value; }
        public string Descripcion { get => _Descripcion; set => _Descripcion = value; }
        public string Script { get => _Script; set => _Script = value; }
        public int Nb { get => _Nb; set => _Nb = value; }
        public string UseModelPrices { get => _UseModelPrices; set => _UseModelPrices = value; }
        public TablaEntidades2D Entidades2D { get => _Entidades2D; set => _Entidades2D = value; }
        #endregion Propiedades

        #region Contructores
        /// <summary>
        /// Creates an empty entities table without reading it; Read fills it later.
        /// </summary>
        public Modelo(TablaModelos parent)
            :
            base(TableId.MODELO, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            _Entidades2D = new TablaEntidades2D(parent.CurrentAppli, parent.FicheroCatalogo, parent.ClaveCatalogo);
        }
        /// <summary>
        /// Unlike the parent-only constructor, this one loads entities at once, reading PERFIL for
        /// the given reference.
        /// </summary>
        public Modelo(string codigo, int grupo, string referencia, string script, string descripcion, int nb, string useModelPrices,
            TablaModelos parent)
            :
            base(TableId.MODELO, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            _Codigo = codigo; 
            _Grupo = grupo;
            _Referencia = referencia;
            _Script = script; 
            _Descripcion = descripcion; 
            _Nb = nb; 
            _UseModelPrices = useModelPrices;
            _Entidades2D = new TablaEntidades2D(parent.CurrentAppli, parent.FicheroCatalogo, parent.ClaveCatalogo);
            CargaEntidades();
        }
        #endregion Contructores

        #region Funciones
        /// <summary>
        /// Finds the PERFIL rank whose name is Referencia, then reads each of its lines into an
        /// Entidad2D. Entities are appended, so every further call, including each Read, adds them
        /// again.
        /// </summary>
        public void CargaEntidades()
        {
            int rank = _Parent.CurrentCatalog.TableGetLineRankFromName(TableId.PERFIL, -1, 0, Referencia, false);
            int nEntidades = _Parent.CurrentCatalog.TableGetLinesNb(TableId.PERFIL, rank);

            for (int j = 0; j < nEntidades; j++)
            {
                Entidad2D entidad2D = new Entidad2D(_Entidades2D);
                entidad2D.Read(rank, j);
                _Entidades2D.Add(entidad2D);
            }
        }

        /// <summary>
        /// The fields are read first because CargaEntidades looks up PERFIL by the Referencia just
        /// read.
        /// </summary>
        public void Read(int rank = -1, int line = -2)
        {
            _Codigo = ReadCodigo(rank, line);
            _Grupo = ReadGrupo(rank, line);
            _Referencia = ReadReferencia(rank, line);
            _Script = ReadScript(rank, line);
            _Descripcion = ReadDescripcion(rank, line);
            _Nb = ReadNBloques(rank, line);
            _UseModelPrices = ReadUseModelPrices(rank, line);

            CargaEntidades();
        }        

        #region Read por columna
        public string ReadCodigo(int rank, int line)
        {
            return ReadColumnString(rank, line, 0);
        }

        public int ReadGrupo(int rank, int line)
        {
            return ReadColumnInt(rank, line, 1);
        }

        public string ReadReferencia(int rank, int line)
        {
            return ReadColumnString(rank, line, 2);
        }

        public string ReadScript(int rank, int line)
        {
            return ReadColumnString(rank, line, 3);
        }

        public string ReadDescripcion(int rank, int line)
        {
            return ReadColumnString(rank, line, 4);
        }

        public int ReadNBloques(int rank, int line)
        {
            return ReadColumnInt(rank, line, 5);
        }

        public string ReadUseModelPrices(int rank, int line)
        {
            return ReadColumnString(rank, line, 6);
        }
        #endregion Read por columna

        #region Write por columna       
        public bool WriteByReferencia(int rank, int line)
        {
            // Name lookup for the reference from the given rank and line, without the fallback
            // scan of the outLine overload.
            int referenceLine = LineRank(Referencia, rank, line, true, false);
            // Inserts when the lookup returns 0 or less and the reference column at that rank
            // differs from the reference.
            if (referenceLine <= 0 && (ReadReferencia(referenceLine, line)) != Referencia)
            {
                referenceLine = InsertLine(rank, line);
            }
            // The row is written at the line found or inserted, in the rank given.
            return Write(rank, referenceLine);
        }
        public bool WriteByCodigo(int rank, int line)
        {
            // The code lookup result is stored in the parent's Rank, which other parent methods
            // reuse; this item's own Rank is updated only when a line is inserted.
            _Parent.Rank = LineRank(_Codigo, rank, line, false, false);
            if (_Parent.Rank <= 0 && (ReadColumnString(_Parent.Rank, line, 0)) != _Codigo)
            {
                _Parent.Rank = InsertLine(rank, line);
                Rank = _Parent.Rank;
            }
            return Write(_Parent.Rank, line);
        }

        /// <summary>
        /// The &amp;&amp; chain stops at the first column that fails, so later columns are left
        /// unwritten and the result is false.
        /// </summary>
        public bool Write(int rank, int line)
        {
            return WriteCodigo(rank, line) && WriteGrupo(rank, line) && WriteReferencia(rank, line) &&
                WriteScript(rank, line) && WriteDescripcion(rank, line) && WriteNBloques(rank, line) && WriteUseModelPrices(rank, line);          
        }

        #region Write por defecto sobre el atributo
        /// <summary>
        /// Each overload in this group writes the field's current value.
        /// </summary>
        public bool WriteCodigo(int rank, int line)
        {
            return WriteCodigo(_Codigo, rank, line);
        }

        public bool WriteGrupo(int rank, int line)
        {
            return WriteGrupo(_Grupo, rank, line);
        }

        public bool WriteReferencia(int rank, int line)
        {
            return WriteReferencia(_Referencia, rank, line);
        }
        public bool WriteScript(int rank, int line)
        {
            return WriteScript(_Script, rank, line);
        }
        public bool WriteDescripcion(int rank, int line)
        {
            return WriteDescripcion(_Descripcion, rank, line);
        }
        public bool WriteNBloques(int rank, int line)
        {
            return WriteNBloques(_Nb, rank, line);
        }
        public bool WriteUseModelPrices(int rank, int line)
        {
            return WriteUseModelPrices(_UseModelPrices, rank, line);
        }
        #endregion Write por defecto sobre el atributo

        public bool WriteCodigo(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 0, false, false);
        }

        /// <summary>
        /// Written as decimal text; ReadGrupo parses it back and returns 0 on text that does not
        /// parse.
        /// </summary>
        public bool WriteGrupo(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 1);
        }

        public bool WriteReferencia(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 2, false, false);
        }
        public bool WriteScript(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 3, false, false);
        }
        public bool WriteDescripcion(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 4, false, false);
        }
        public bool WriteNBloques(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 5);
        }
        public bool WriteUseModelPrices(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 6, false, false);
        }
        #endregion Write por columna

        /// <summary>
        /// Runs the code lookup with rank -1 and line 0, then deletes through DeleteLine(int), in
        /// the cluster of the line found.
        /// </summary>
        public int DeleteByCode()
        {
            return DeleteLineByCode(_Codigo);            
        }

        /// <summary>
        /// With both defaults negative, DeleteLine falls back to this item's stored Rank and Line
        /// when either is non-negative.
        /// </summary>
        public int Delete(int rank = -1, int line = -1)
        {
            return DeleteLine(rank, line);
        }

        #endregion Funciones
    }
}
