/*
 * Holds one row of the catalog's 3D entity table, twelve columns in order from _Referencia at 0 to
 * _NBloques at 11. It also owns a TablaPrimitivas3D built on the same catalog file and key, and
 * every constructor takes the catalog, file and key from the parent TablaEntidades3D. Read fills
 * every field from one rank and line. Write sends the fields back and then writes the primitives
 * into the cluster keyed by the entity's line. WriteByReferencia finds or inserts that line first,
 * and CargaPrimitivas fills the primitives table from a rank, falling back on the item's Rank.
 */
using KD.SDK;
using System.Windows.Forms;

namespace MelbeRo.MobiScriptHelper
{
    /// <summary>
    /// Entidades tridimensionales para ti mismo
    /// </summary>
    public class Entidad3D : MobiScriptTableItem
    {
        /// <summary>
        /// The field order matches the column index used by both the Read and the Write methods, so
        /// a new column needs both index lists kept in step.
        /// </summary>
        string _Referencia = "";
        int _Ancho = 0;
        int _Profundidad = 0;
        int _Altura = 0;
        int _Alisado = 0;
        int _No = 0;
        int _Angulo = 0;
        int _AnguloV = 0;
        int _Apertura = 0;
        int _Izquierda = 0;
        int _Cerrado = 0;
        int _NBloques = 0;
        /// <summary>
        /// In this class it is read only while the primitives table is built.
        /// </summary>
        TablaEntidades3D _Parent = null;
        TablaPrimitivas3D _Primitivas3D = null;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="parent"></param>
        public Entidad3D(TablaEntidades3D parent): base(CatalogEnum.TableId.TableIdEntity3d, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            _Primitivas3D = new TablaPrimitivas3D(CurrentCatalog, _Parent.FicheroCatalogo, _Parent.ClaveCatalogo);
        }
        /// <summary>
        /// Stores the rank so that CargaPrimitivas, called with no argument, loads the primitives
        /// of this row.
        /// </summary>
        public Entidad3D(TablaEntidades3D parent, int rank): base(CatalogEnum.TableId.TableIdEntity3d, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Parent = parent;
            Rank = rank;
            _Primitivas3D = new TablaPrimitivas3D(CurrentCatalog, _Parent.FicheroCatalogo, _Parent.ClaveCatalogo);

        }


        /// <summary>
        /// Copies all twelve values into their fields and builds the primitives table. The row
        /// itself is written only later, by Write or WriteByReferencia.
        /// </summary>
        public Entidad3D(string referencia, int ancho, int profundidad, int altura, int alisado, int no,
                int angulo, int anguloV, int apertura, int izquierda, int cerrado, int nBloques, TablaEntidades3D parent)
            : base(CatalogEnum.TableId.TableIdEntity3d, parent.CurrentCatalog, parent.FicheroCatalogo, parent.ClaveCatalogo)
        {
            _Referencia = referencia;
            _Ancho = ancho;
            _Profundidad = profundidad;
            _Altura = altura;
            _Alisado = alisado;
            _No = no;
            _Angulo = angulo;
            _AnguloV = anguloV;
            _Apertura = apertura;
            _Izquierda = izquierda;
            _Cerrado = cerrado;
            _NBloques = nBloques;

            _Parent = parent;

            // Llamamos al contructor de la tabla base
            _Primitivas3D = new TablaPrimitivas3D(CurrentCatalog, _Parent.FicheroCatalogo, _Parent.ClaveCatalogo);

        }


        /// <summary>
        /// These setters let callers fill an entity before TablaEntidades3D.AddWriteByReferencia
        /// copies every value into a new one.
        /// </summary>
        public string Referencia { get { return _Referencia; } set { _Referencia = value; } }
        public int Ancho { get { return _Ancho; } set { _Ancho = value; } }
        public int Profundidad { get { return _Profundidad; } set { _Profundidad = value; } }
        public int Altura { get { return _Altura; } set { _Altura = value; } }
        public int Alisado { get { return _Alisado; } set { _Alisado = value; } }
        public int No { get { return _No; } set { _No = value; } }
        public int Angulo { get { return _Angulo; } set { _Angulo = value; } }
        public int AnguloV { get { return _AnguloV; } set { _AnguloV = value; } }
        public int Apertura { get { return _Apertura; } set { _Apertura = value; } }
        public int Izquierda { get { return _Izquierda; } set { _Izquierda = value; } }
        public int Cerrado { get { return _Cerrado; } set { _Cerrado = value; } }
        public int NBloques { get { return _NBloques; } set { _NBloques = value; } }
        public TablaPrimitivas3D Primitivas3D { get { return _Primitivas3D; } set { _Primitivas3D = value; } }
        /// <summary>
        /// Reads and replaces the same table as Primitivas3D; a table set through either is the one
        /// Write walks.
        /// </summary>
        public TablaPrimitivas3D Primitivas3D1 { get { return _Primitivas3D; } set { _Primitivas3D = value; } }

        public void ReadByReferencia()
        {
            int line = LineRank(_Referencia, -1, 0, true);
            Read(-1, line);
        }

        /// <summary>
        /// All twelve reads use one rank and line, and the defaults pass -1 and -2 straight to the
        /// base reads.
        /// </summary>
        public void Read(int rank = -1, int line = -2)
        {
            _Referencia = ReadReferencia(rank, line);
            _Ancho = ReadAncho(rank, line);
            _Profundidad = ReadProfundidad(rank, line);
            _Altura = ReadAltura(rank, line);
            _Alisado = ReadAlisado(rank, line);
            _No = ReadNo(rank, line);
            _Angulo = ReadAngulo(rank, line);
            _AnguloV = ReadAnguloV(rank, line);
            _Apertura = ReadApertura(rank, line);
            _Izquierda = ReadIzquierda(rank, line);
            _Cerrado = ReadCerrado(rank, line);
            _NBloques = ReadNBloques(rank, line);
        }

        /// <summary>
        /// Column 0 is the only one read as text; columns 1 to 11 come back through ReadColumnInt.
        /// </summary>
        public string ReadReferencia(int rank, int line)
        {
            return ReadColumnString(rank, line, 0);
        }

        public int ReadAncho(int rank, int line)
        {
            return ReadColumnInt(rank, line, 1);
        }

        public int ReadProfundidad(int rank, int line)
        {
            return ReadColumnInt(rank, line, 2);
        }

        public int ReadAltura(int rank, int line)
        {
            return ReadColumnInt(rank, line, 3);
        }

        public int ReadAlisado(int rank, int line)
        {
            return ReadColumnInt(rank, line, 4);
        }

        public int ReadNo(int rank, int line)
        {
            return ReadColumnInt(rank, line, 5);
        }

        public int ReadAngulo(int rank, int line)
        {
            return ReadColumnInt(rank, line, 6);
        }

        public int ReadAnguloV(int rank, int line)
        {
            return ReadColumnInt(rank, line, 7);
        }

        public int ReadApertura(int rank, int line)
        {
            return ReadColumnInt(rank, line, 8);
        }

        public int ReadIzquierda(int rank, int line)
        {
            return ReadColumnInt(rank, line, 9);
        }

        public int ReadCerrado(int rank, int line)
        {
            return ReadColumnInt(rank, line, 10);
        }

        public int ReadNBloques(int rank, int line)
        {
            return ReadColumnInt(rank, line, 11);
        }


        /// <summary>
        /// Looks up the row by reference. When the result is 0 or less and column 0 does not match,
        /// a line is inserted. The entity is written at the line found or inserted.
        /// </summary>
        public bool WriteByReferencia(int rank, int line)
        {
            int r = LineRank(Referencia, rank, line, true);
            if(r <= 0)
            {
                if(ReadColumnString(r, line, 0) != Referencia)
                {
                    r = InsertLine(rank, line); 
                }
            }
            return Write(rank, r);
        }

        /// <summary>
        /// Primitives are written even when a column write failed. Their result is ignored and only
        /// the column result is returned. Primitive n goes to line n of the primitives' cluster of
        /// the entity's line, as Carga reads them: the third primitive to line 2, added to the
        /// cluster when it is not there yet.
        /// </summary>
        public bool Write(int rank, int line)
        {
            // The && chain stops at the first failed column, so a failure in WriteAltura leaves
            // columns 4 to 11 unwritten.
            bool b =   WriteReferencia(rank, line) && 
            WriteAncho(rank, line) && WriteProfundidad(rank, line) && WriteAltura(rank, line) &&
            WriteAlisado(rank, line) && WriteNo(rank, line) && WriteAngulo(rank, line) && WriteAnguloV(rank, line) &&
            WriteApertura(rank, line) && WriteIzquierda(rank, line) && WriteCerrado(rank, line) && WriteNBloques(rank, line);

            if(_Primitivas3D.Count > 0)
            {
                int x = 0;
                foreach(Primitiva3D primitiva in _Primitivas3D)
                {
                    // The line count is asked for again on every pass, with the entity's line as
                    // its rank, so an insert made for one primitive is counted before the next
                    // primitive is checked.
                    if (x >= CurrentCatalog.TableGetLinesNb(primitiva.IdTabla, line))
                        primitiva.InsertLine(line, x);
                    // x grows only after the write, so the insert and the write use the same line.
                    primitiva.Write(line, x++);
                }
            }

            return b;
        }

        /// <summary>
        /// Each of these overloads passes the current field value to the matching value overload
        /// below, which holds the column index.
        /// </summary>
        public bool WriteReferencia(int rank, int line)
        {
            return WriteReferencia(_Referencia, rank, line);
        }


        public bool WriteAncho(int rank, int line)
        {
            return WriteAncho(_Ancho, rank, line);
        }

        public bool WriteProfundidad(int rank, int line)
        {
            return WriteProfundidad(_Profundidad, rank, line);
        }

        public bool WriteAltura(int rank, int line)
        {
            return WriteAltura(_Altura, rank, line);
        }

        public bool WriteAlisado(int rank, int line)
        {
            return WriteAlisado(_Alisado, rank, line);
        }

        public bool WriteNo(int rank, int line)
        {
            return WriteNo(_No, rank, line);
        }

        public bool WriteAngulo(int rank, int line)
        {
            return WriteAngulo(_Angulo, rank, line);
        }

        public bool WriteAnguloV(int rank, int line)
        {
            return WriteAnguloV(_AnguloV, rank, line);
        }

        public bool WriteApertura(int rank, int line)
        {
            return WriteApertura(_Apertura, rank, line);
        }

        public bool WriteIzquierda(int rank, int line)
        {
            return WriteIzquierda(_Izquierda, rank, line);
        }

        public bool WriteCerrado(int rank, int line)
        {
            return WriteCerrado(_Cerrado, rank, line);
        }

        public bool WriteNBloques(int rank, int line)
        {
            return WriteNBloques(_NBloques, rank, line);
        }


        /// <summary>
        /// The value overloads write a given value to one column without touching the fields. For
        /// example, WriteAncho(600, r, l) writes the text 600 to column 1.
        /// </summary>
        public bool WriteReferencia(string value, int rank, int line)
        {
            return WriteColumn(value, rank, line, 0);
        }


        public bool WriteAncho(int value, int rank, int line)
        {
            return WriteColumn(value.ToString(), rank, line, 1);
        }

        public bool WriteProfundidad(int value, int rank, int line)
        {
            return WriteColumn(value.ToString(), rank, line, 2);
        }

        public bool WriteAltura(int value, int rank, int line)
        {
            return WriteColumn(value.ToString(), rank, line, 3);
        }

        /// <summary>
        /// Columns 4, 5, 9 and 10 go through WriteColumnBool with the raw int, while the other
        /// numeric columns are written as ToString text.
        /// </summary>
        public bool WriteAlisado(int value, int rank, int line)
        {
            return WriteColumnBool(value, rank, line, 4);
        }

        public bool WriteNo(int value, int rank, int line)
        {
            return WriteColumnBool(value, rank, line, 5);
        }

        public bool WriteAngulo(int value, int rank, int line)
        {
            return WriteColumn(value.ToString(), rank, line, 6);
        }

        public bool WriteAnguloV(int value, int rank, int line)
        {
            return WriteColumn(value.ToString(), rank, line, 7);
        }

        public bool WriteApertura(int value, int rank, int line)
        {
            return WriteColumn(value.ToString(), rank, line, 8);
        }

        public bool WriteIzquierda(int value, int rank, int line)
        {
            return WriteColumnBool(value, rank, line, 9);
        }

        public bool WriteCerrado(int value, int rank, int line)
        {
            return WriteColumnBool(value, rank, line, 10);
        }

        public bool WriteNBloques(int value, int rank, int line)
        {
            return WriteColumn(value.ToString(), rank, line, 11);
        }


        public void CargaPrimitivas(int rank = -1)
        {
            if(rank < 0) rank = Rank;
            _Primitivas3D.Carga(rank);
        }
    }
}
