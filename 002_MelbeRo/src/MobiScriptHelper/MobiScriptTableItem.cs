/*
 * Gives typed row access to one table of a KD.SDK Catalog, where a cell is addressed by rank, line
 * and column, and every call carries the table id fixed at construction. Subclasses map their
 * fields to column indexes and call the read and write helpers here. The stored Rank and Line act
 * as a default position: WriteColumn and the parameterless DeleteLine fall back to them. The
 * delete-by-code and delete-by-reference methods set Rank to the cluster of the line they find.
 * When a cell cannot be set, WriteColumn inserts a line and sets the value again.
 */
using KD.SDK;
using static KD.SDK.CatalogEnum;
using System;
using System.Collections.Generic;
using System.Linq;

namespace MelbeRo.MobiScriptHelper
{
    public class MobiScriptTableItem
    {
        TableId _IdTabla;
        Catalog _Catalog;

        string _FicheroCatalogo;
        string _ClaveCatalogo = "";

        /// <summary>
        /// Default position, used by WriteColumn when both rank and line are negative and by
        /// DeleteLine(); both start at 0.
        /// </summary>
        int _Rank = 0;
        int _Line = 0;

        #region Propiedades
        public TableId IdTabla
        {
            set { _IdTabla = value; }
            get { return _IdTabla; }
        }

        public Catalog CurrentCatalog
        {
            get { return _Catalog; }
        }

        public int Rank { get => _Rank; set => _Rank = value; }
        public int Line { get => _Line; set => _Line = value; }
        public TableId IdTabla1 { get => _IdTabla; set => _IdTabla = value; }
        #endregion Propiedades

        #region Constructor

        public MobiScriptTableItem(TableId tabla, Catalog catalog, string ficheroCatalogo,
            string claveCatalogo)
        {
            _IdTabla = tabla;
            _FicheroCatalogo = ficheroCatalogo;
            _ClaveCatalogo = claveCatalogo;
            _Catalog = catalog;
        }

        #endregion Constructor

        #region Funciones protegidas y públicas

        #region Funciones para Lectura

        public int ReadLineRankByName(string name, int rank = -1)
        {
            return LineRank(name, rank, 0);
        }

        public int ReadLineRankByCode(string code, int rank = -1)
        {
            return LineRank(code, rank, 0, false);
        }

        public string ReadColumnString(int rank, int line, int column)
        {            
            return ReadColumn(rank, line, column).ToString();
        }

        public int ReadColumnInt(int rank, int line, int column)
        {
            int valor;
            // A failed parse, such as an empty cell, leaves valor at 0, so unparsable text and a
            // real zero give the same result.
            int.TryParse(ReadColumn(rank, line, column).ToString(), out valor);
            return valor;
        }

        public double ReadColumnDouble(int rank, int line, int column)
        {
            double valor;
            // Parses with the current culture, matching WriteColumnDouble, which formats with it.
            double.TryParse(ReadColumn(rank, line, column).ToString(), out valor);
            return valor;
        }

        public bool ReadColumnBool(int rank, int line, int column)
        {
            // Only the value 1 counts as true; 2 or unparsable text give false.
            return ReadColumnInt(rank, line, column) == 1;
        }

        public object ReadColumn(int rank, int line, int column)
        {
            // A negative line stands for the active line: rank is replaced by the catalog's active
            // line rank for this table. The negative line itself is passed on unchanged.
            if (line < 0)
            {
                rank = this._Catalog.TableGetActiveLineRank(_IdTabla);                
            }

            return this._Catalog.TableGetLineInfo(_IdTabla, rank, line, column); 
        }

        /// <summary>
        /// The byName flag picks between the SDK's name lookup and its code lookup; rank, line and
        /// backScan are handed on unchanged.
        /// </summary>
        public int LineRank(string value, int rank, int line, bool byName = true, bool backScan = false)
        {
            if (!byName)
            {
                return this._Catalog.TableGetLineRankFromCode(_IdTabla, rank, line, value, backScan);
            }
            return this._Catalog.TableGetLineRankFromName(_IdTabla, rank, line, value, backScan);
        }

        /// <summary>
        /// Runs the same lookup and, only when it fails, scans every line of the table for a cell
        /// equal to value. It puts the first matching line in outLine, or leaves -1. The returned
        /// value is always the SDK lookup result, so callers must check outLine to see the scan's
        /// match.
        /// </summary>
        public int LineRank(string value, int rank, int line, ref int outLine, bool byName = true, bool backScan = false)
        {
            int posRank  = -1;
            int posLinea = -1;
            int ranktmp = -2;
            outLine = -1;

            int codigo = byName ? this._Catalog.TableGetLineRankFromName(_IdTabla, rank, line, value, backScan) : this._Catalog.TableGetLineRankFromCode(_IdTabla, rank, line, value, backScan);
            if (codigo < 0)
            {

                #region Switch de seleccion de la tabla

                // Picks the column the scan compares: posRank for name lookups and posLinea for
                // code lookups. For MODELO that is column 2 (reference) or column 0 (code),
                // matching Modelo's layout. The scan reads rank -2 for every table except
                // FAMILIA_ACABADO, which reads rank 0; tables not listed leave both columns at -1.
                switch (IdTabla)
                {
                    #region TABLA_GLOBAL
                    case TableId.GLOBAL:
                        {
                            posRank = 0;
                            break;
                        }
                    #endregion TABLA_GLOBAL   

                    #region TABLA_TIPO_MODELO
                    case TableId.MODELO_FAMILIA:
                        {
                            posLinea = 0;
                            posRank = 1;
                            break;
                        }
                    #endregion TABLA_TIPO_MODELO 

                    #region TABLA_MODELO
                    case TableId.MODELO:
                        {
                            posLinea = 0;
                            posRank = 2;
                            break;
                        }
                    #endregion TABLA_MODELO 

                    #region TABLA_ACABADO_MODELO
                    case TableId.MODELO_ACABADO:
                        {
                            posLinea = 2;
                            posRank = 3;
                            break;
                        }
                    #endregion TABLA_ACABADO_MODELO 
                  
                    #region TABLA_FORJA
                    case TableId.FORJA:
                        {
                            posRank = 0;
                            break;
                        }
                    #endregion TABLA_FORJA

                    #region TABLA_ACABADO
                    case TableId.ACABADO:
                        {
                            posRank = 0;
                            break;
                        }
                    #endregion TABLA_ACABADO  
   
                    #region TABLA_FAMILIA_ACABADO
                    case TableId.FAMILIA_ACABADO:
                        {
                            posLinea = 0;
                            posRank = 2;
                            ranktmp = 0;                            
                            break;
                        }
                    #endregion TABLA_FAMILIA_ACABADO
                }

                #endregion Switch de seleccion de la tabla
                // Counts lines over the whole table, not within ranktmp.
                int nLineas = this._Catalog.TableGetLinesNb(IdTabla);
                for (int iPos = 0; iPos < nLineas; iPos++)
                {
                    if (_Catalog.TableGetLineInfo(IdTabla, ranktmp, iPos, byName ? posRank : posLinea) == value)
                    {
                        outLine = iPos;
                        break;
                    }
                }                
            }

            return codigo;
        }


        #endregion Funciones para Lectura

        #region Funciones para insercion/borrado

        #region Insercion
        public int InsertLine(int rank, int line)
        {
            return this.InsertLines(rank, line);
        }

        public int InsertLines(int rank, int line, int nLines = 1)
        {
            int nLineas = this._Catalog.TableGetLinesNb(_IdTabla, rank);
            int rtn = -1;
            if (line >= nLineas || line < 0 && rank > -1)
            {
                rtn = this._Catalog.TableAddLines(_IdTabla, rank, nLines);
                line = rtn;
            }
            else
            {
                rtn = this._Catalog.TableInsertLines(_IdTabla, rank, line, nLines);
            }
            return rtn;
        }

        #endregion Insercion

        #region Borrados

        public int DeleteLineByCode(string code, bool bakscan = false)
        {
            int lineRankFromCode = this._Catalog.TableGetLineRankFromCode(_IdTabla, -1, 0, code, bakscan);
            int clusterRank = this._Catalog.TableGetClusterRankFromLineRank(_IdTabla, lineRankFromCode);
            Rank = clusterRank;// Hace que modifica en el cluster que le correponde
            
            return DeleteLine(lineRankFromCode);
        }

        public int DeleteLineByReference(string reference, bool bakscan = false)
        {
            int lineRankFromName = this._Catalog.TableGetLineRankFromName(_IdTabla, -1, 0, reference, bakscan);                        
            int clusterRank = this._Catalog.TableGetClusterRankFromLineRank(_IdTabla, lineRankFromName);
            Rank = clusterRank;// Hace que modifica en el cluster que le correponde

            return DeleteLine(lineRankFromName);
        }

        /// <summary>
        /// Deletes at the stored Rank and Line through the two-argument overload.
        /// </summary>
        public int DeleteLine()
        {
            return this.DeleteLine(Rank, Line);
        }
        /// <summary>
        /// Borra la línea contada desde el principio de la tabla, en el cluster que la contiene.
        /// </summary>
        public int DeleteLine( int line)
        {
            return this.DeleteLines(-1, line);
        }

        public int DeleteLine(int rank, int line)
        {
            int ret = -1;
            bool borrado = line >= 0 && rank < 0;
            if (borrado)
            {
                ret = this.DeleteLine(line > 0 ? line : Line);
            }
            else if(!borrado && rank < 0 && (Rank >= 0 || Line >= 0))
            {
                // With the stored Rank and Line both negative, the else branch deletes instead.
                ret = this.DeleteLine();
            }
            else
            {
                ret = this.DeleteLines(rank, line);
            }

            return ret;
        }

        public int DeleteLines(int rank, int line, int nLines = 1)
        {
            if (_IdTabla == TableId.MODELO || _IdTabla == TableId.MODELO_FAMILIA)
            {
                if (rank > 0 && line <= 0)
                {
                    line = rank;
                    rank = -1;
                }
            }

            return this._Catalog.TableDeleteLines(_IdTabla, rank, line, nLines);
        }

        #endregion Borrados

        #endregion Funciones para insercion/borrado

        #region Funciones para Escritura

        #region Específicas
        protected bool WriteColumnBool(int value, int rank, int line, int column)
        {
            // Negative values are written as "0"; any other value is written as its number, so 5
            // stays "5" rather than becoming 1.
            if (value >= 0)
                return WriteColumn(value.ToString(), rank, line, column);
            return WriteColumn("0", rank, line, column);
        }

        protected bool WriteColumnBool(bool value, int rank, int line, int column)
        {
            return WriteColumnInt((value) ? 1 : 0, rank, line, column);
        }

        protected bool WriteColumnDouble(double value, int rank, int line, int column)
        {
            return WriteColumn(value.ToString(), rank, line, column);
        }

        protected bool WriteColumnInt(int value, int rank, int line, int column)
        {
            return WriteColumn(value.ToString(), rank, line, column);
        }
        #endregion Específicas

        #region Genérica
        protected bool WriteColumn(string value, int rank, int line, int column,
           bool insert = false, bool esLlamada3d = false)
        {
            // Both negative means the caller gave no position, so the stored Rank and Line are
            // used; a single negative argument is passed through.
            if (rank < 0 && line < 0)
            {
                rank = Rank;
                line = Line;
            }

            bool ret = true;
            // A set that fails, or an explicit insert request, leads to inserting a line at this
            // position before the value is set again.
            if (!CurrentCatalog.TableSetLineInfo(_IdTabla, rank, line, column, value) || insert)
            {
                #region Debug

                bool esModeloAcabado = _IdTabla == TableId.BLOQUE_ACABADO;

                // Funciones con esLlamada3d excepciones
                bool excepcionesEsLlamada3d = (column == 1 || column == 3 || column == 8 || column == 12 || column == 13);

                // BLOQUE_ACABADO columns 1, 3, 8, 12 and 13 skip the insert and go straight to the
                // second set. Otherwise rank is clamped to the table's last line index, so with 4
                // lines a rank of 6 becomes 3. ret then records whether InsertLines returned a
                // non-negative result.
                if(!(esModeloAcabado && excepcionesEsLlamada3d))
                {
                    int nLines = this.CurrentCatalog.TableGetLinesNb(IdTabla);
                    if (nLines <= rank)
                        rank = nLines -1;
                    ret = InsertLines(rank, line) >= 0;
                }

                #endregion Debug                
            }

            // True only when the final TableSetLineInfo writes the value; CurrentCatalog is only
            // null-checked here, after it has already been used above.
            return (CurrentCatalog != null && CurrentCatalog.TableSetLineInfo(_IdTabla, rank, line, column, value) && ret);
        }
        
        /// <summary>
        /// Performs a single set at the given position, with no fallback to the stored position and
        /// no insert, so a failure is reported only by the return value.
        /// </summary>
        public bool WriteColumnWithOutError(string value, int rank, int line, int column,
            bool insert = false, bool esLlamada3d = false)
        {
            return CurrentCatalog.TableSetLineInfo(_IdTabla, rank, line, column, value);
        }
        #endregion Genérica
        #endregion Funciones para Escritura

        #region Funciones para podernos mover en el fichero fuente de la tabla de catalogo
        public string ReadLineStr(int rank, int line)
        {
            return _Catalog.TableGetLine(_IdTabla, rank, line);
        }

        /// <summary>
        /// Splits the raw line on tabs into its columns; a null or empty line gives null, not an
        /// empty list.
        /// </summary>
        public List<string> ReadLine(int rank, int line)
        {
            List<string> lstData = null;
            string res = ReadLineStr(rank, line);
            if (!string.IsNullOrEmpty(res))
            {
                lstData = res.Split('\t').ToList();
            }
            return lstData;
        }
        #endregion Funciones para podernos mover en el fichero fuente de la tabla de catalogo

        #region Funciones varias

        /// <summary>
        /// Saves the whole catalog to the file name given at construction.
        /// </summary>
        public bool Save()
        {
            return _Catalog.FileSave(_FicheroCatalogo);
        }

        #endregion Funciones varias

        #endregion Funciones protegidas y públicas
    }
}
