/*
 * Represents one row of the FAMILIA_TIPO_ACABADO catalog table, holding columns 0 to 6 as fields,
 * plus the TablaFamiliaAcabados of finish rows that belong to it. Read fills every field through
 * the base class's ReadColumn. Either CargaAcabados overload then reads a number of rows into
 * FamiliaAcabado objects and appends them to that table. The write methods cover columns 1 to 6,
 * each either from the stored field or from an explicit value. They go through the base
 * WriteColumn, which may insert a line when a plain set fails.
 */
using KD.SDK;
using static KD.SDK.CatalogEnum;

namespace MelbeRo.MobiScriptHelper
{
    public class FamiliaTipoAcabado : MobiScriptTableItem
    {
        /// <summary>
        /// Supplies the Appli, catalog file and key when CargaAcabados has to create the finishes
        /// table itself.
        /// </summary>
        private TablaFamiliaTiposAcabado _Parent;

        private string _Familia;
        private string _Referencia;
        private string _Num;
        private string _Seleccion;
        private string _Enlazadas;
        private string _CodAcabadoAddRef;
        private int _Nb;

        /// <summary>
        /// The parent-only constructor creates this table, but the full constructor leaves it null,
        /// which is why both CargaAcabados overloads create it on demand.
        /// </summary>
        private TablaFamiliaAcabados _FamiliaAcabados;

        #region Propiedades

        public string Familia { get => _Familia; set => _Familia = value; }
        public string Referencia { get => _Referencia; set => _Referencia = value; }
        public string Num { get => _Num; set => _Num = value; }
        public string Seleccion { get => _Seleccion; set => _Seleccion = value; }
        public string Enlazadas { get => _Enlazadas; set => _Enlazadas = value; }
        public string CodAcabadoAddRef { get => _CodAcabadoAddRef; set => _CodAcabadoAddRef = value; }
        public int Nb { get => _Nb; set => _Nb = value; }
        public TablaFamiliaAcabados FamiliaAcabados { get => _FamiliaAcabados; set => _FamiliaAcabados = value; }
        #endregion Propiedades

        #region Contructores
        public FamiliaTipoAcabado(TablaFamiliaTiposAcabado parent)
            :
            base(TableId.FAMILIA_TIPO_ACABADO, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            _FamiliaAcabados = new TablaFamiliaAcabados(parent.CurrentAppli, parent.FicheroCatalogo, parent.ClaveCatalogo);
        }

        /// <summary>
        /// Sets the fields only; it reads nothing from the catalog and leaves the finishes table
        /// null.
        /// </summary>
        public FamiliaTipoAcabado(string familia, string referencia, string num, string seleccion, string enlazadas,
            string codAcabadoAddRef, int nb, TablaFamiliaTiposAcabado parent)
            :
            base(TableId.FAMILIA_TIPO_ACABADO, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            _Familia = familia;
            _Referencia = referencia;
            _Num = num;
            _Seleccion = seleccion;
            _Enlazadas = enlazadas;
            _CodAcabadoAddRef = codAcabadoAddRef;
            _Nb = nb;
        }
        #endregion Contructores

        #region Funciones
        /// <summary>
        /// With the default line of -2, ReadColumn sees a negative line, so rank is replaced by the
        /// table's active line rank; the seven columns are then read in order 0 to 6 into the
        /// fields.
        /// </summary>
        public void Read(int rank = -1, int line = -2)
        {
            _Familia = ReadFamilia(rank, line);
            _Referencia = ReadReferencia(rank, line);
            _Num = ReadNum(rank, line);
            _Seleccion = ReadSeleccion(rank, line);
            _Enlazadas = ReadEnlazadas(rank, line);
            _CodAcabadoAddRef = ReadCodAcabadoRef(rank, line);
            _Nb = ReadNBloques(rank, line);
        }

        public void CargaAcabados()
        {
            if (_FamiliaAcabados == null)
            {
                _FamiliaAcabados = new TablaFamiliaAcabados(_Parent.CurrentAppli, _Parent.FicheroCatalogo, _Parent.ClaveCatalogo);
            }

            for (int j = 0; j < Nb; j++)
            {
                FamiliaAcabado acabado = new FamiliaAcabado(_FamiliaAcabados);
                acabado.Read(Rank, j);
                _FamiliaAcabados.Add(acabado);
            }
        }

        public void CargaAcabados(int rank = -1, int line = -1, int nb = 0)
        {
            if (_FamiliaAcabados == null)
            {
                _FamiliaAcabados = new TablaFamiliaAcabados(_Parent.CurrentAppli, _Parent.FicheroCatalogo, _Parent.ClaveCatalogo);
            }

            // Any rank of 0 or below becomes -1 and any line of 0 or below becomes 0; for example
            // rank 0, line -1, nb 3 reads positions (-1,0), (-1,1) and (-1,2).
            if (rank <= 0)
                rank = -1;
            if (line <= 0)
                line = 0;

            // Rows are read consecutively from the start line; an nb of 0 or less reads none.
            for (int j = 0; j < nb; j++)
            {
                FamiliaAcabado acabado = new FamiliaAcabado(_FamiliaAcabados);
                acabado.Read(rank, line + j);
                _FamiliaAcabados.Add(acabado);
            }
        }

        #region Read por columna
        public string ReadFamilia(int rank, int line)
        {
            return ReadColumnString(rank, line, 0);
        }

        public string ReadReferencia(int rank, int line)
        {
            return ReadColumnString(rank, line, 1);
        }

        public string ReadNum(int rank, int line)
        {
            return ReadColumnString(rank, line, 2);
        }

        public string ReadSeleccion(int rank, int line)
        {
            return ReadColumnString(rank, line, 3);
        }

        public string ReadEnlazadas(int rank, int line)
        {
            return ReadColumnString(rank, line, 4);
        }

        public string ReadCodAcabadoRef(int rank, int line)
        {
            return ReadColumnString(rank, line, 5);
        }

        /// <summary>
        /// Returns 0 when the cell does not parse as an integer, because ReadColumnInt ignores the
        /// TryParse result.
        /// </summary>
        public int ReadNBloques(int rank, int line)
        {
            return ReadColumnInt(rank, line, 6);
        }
        #endregion Read por columna

        #region Write por columna

        #region Write por defecto sobre el atributo
        /// <summary>
        /// Each overload in this group writes the value currently held in its field to the given
        /// position.
        /// </summary>
        public bool WriteReferencia(int rank, int line)
        {
            return WriteReferencia(_Referencia, rank, line);
        }
        public bool WriteNum(int rank, int line)
        {
            return WriteNum(_Num, rank, line);
        }
        public bool WriteSeleccion(int rank, int line)
        {
            return WriteSeleccion(_Seleccion, rank, line);
        }
        public bool WriteEnlazadas(int rank, int line)
        {
            return WriteEnlazadas(_Enlazadas, rank, line);
        }
        public bool WriteCodAcabadoRef(int rank, int line)
        {
            return WriteCodAcabadoRef(_CodAcabadoAddRef, rank, line);
        }
        public bool WriteNBloques(int rank, int line)
        {
            return WriteNBloques(_Nb, rank, line);
        }
        #endregion Write por defecto sobre el atributo

        /// <summary>
        /// These explicit-value writes pass insert false, but WriteColumn still inserts a line when
        /// the first set fails. When rank and line are both negative, it falls back to the stored
        /// Rank and Line.
        /// </summary>
        public bool WriteReferencia(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 1, false, false);
        }
        public bool WriteNum(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 2, false, false);
        }
        public bool WriteSeleccion(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 3, false, false);
        }
        public bool WriteEnlazadas(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 4, false, false);
        }
        public bool WriteCodAcabadoRef(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 5, false, false);
        }
        /// <summary>
        /// Stores the count as decimal text in column 6, which ReadNBloques parses back.
        /// </summary>
        public bool WriteNBloques(int value, int rank, int line)
        {
            return WriteColumnInt(value, rank, line, 6);
        }
        #endregion Write por columna

        #endregion Funciones
    }
}
